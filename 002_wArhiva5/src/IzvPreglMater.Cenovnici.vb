' Sets up a Crystal Reports document, already held in oRpt, for price-list and stock reports. It
' does this by rewriting formula field texts, applying parameter values and setting the record
' selection formula. Each method acts only when sOutput is E, P, G or XLS, and reads oRpt
' directly, so the report must be loaded before any of them is called. Every parameter is passed
' through the shared pvCollection, which is cleared and refilled before each ApplyCurrentValues
' call. Cenovnik builds up to six price columns from stKoiCeni, while CeniPoOe, IzvDistr and
' PerIzvMag each pass plain values to named report parameters.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    '17.08.2012 Cenovnik
    Public Sub Cenovnik(ByVal SoDanok As String, ByVal stKoiCeni() As SiteCeni, ByVal KolkuCeni As Integer, ByVal simeProc As String, _
                        ByVal Podred As String, ByVal PocnuvaSo As DaNe, ByVal sGrpBy As String, ByVal KolicOd As String, _
                        ByVal KolicDo As String, ByVal sPrikZaliha As String, ByVal GrOrgEd As DaNe, ByVal Podr As String)
        ' For any other output code the whole method does nothing, so the report keeps the
        ' formulas, parameters and selection it was designed with.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' Empty bounds become very wide numeric literals so the selection formula built at the
            ' end always has two numbers. For example, KolicOd "" and KolicDo "50" give
            ' {@Vl-Iz}>=-9999999999999999999.99 and {@Vl-Iz}<=50. Non-empty bounds are inserted as
            ' typed, so they must already be numbers that Crystal can read.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"

            ' Formula fields are addressed only by position. Slots 0 to 5 hold the column
            ' captions, 6 to 11 the price formulas, and 12 to 17 the price-times-ImaKomerc
            ' formulas. The report's formula order must follow this layout.
            Dim oFormulas As FormulaFieldDefinitions
            oFormulas = oRpt.DataDefinition.FormulaFields
            '16.04.2013
            Dim Ceni As Boolean
            ' Both formula texts are reset at the start of each slot. A slot whose ImePole matches
            ' no known field therefore gets empty formula text, not the text left over from the
            ' previous slot.
            Dim fCena, fCenaSoOsnova As String

            Dim i, KolkuPodgrupi As Integer
            ' oF has indexes 0 to 5, so stKoiCeni must not go above index 5 when a slot matches a
            ' price field. ObCeni and ObCeniSoOsnova have extra room.
            Dim [oF](5) As FormulaFieldDefinition
            Dim ObCeni(11) As FormulaFieldDefinition
            Dim ObCeniSoOsnova(6) As FormulaFieldDefinition

            Dim pvPocnuva, pvGrpBy, pvPrikZaliha, pvPodr As ParameterDiscreteValue
            Dim sSelForm As String

            ' The loop bound comes from the array itself, with slots running 0 to UBound. A
            ' three-element stKoiCeni rewrites slots 0, 1 and 2 only. Formulas for higher slots
            ' keep whatever text the report file holds.
            KolkuPodgrupi = UBound(stKoiCeni)

            For i = 0 To KolkuPodgrupi
                Ceni = False
                fCena = ""
                fCenaSoOsnova = ""

                ' Slot i is paired with formula i+6 for the plain price and formula i+12 for the
                ' price multiplied by ImaKomerc. For example, i = 2 uses formulas 8 and 14.
                ObCeni(i) = oFormulas(i + 6)
                ObCeniSoOsnova(i) = oFormulas(i + 12)

                ' GrOrgEd chooses the data source. DaNe.Ne reads fields of sp_soart_zaliha_oe, and
                ' any other value reads sp_Cenovnik_Gr_Orged. Apart from the table name the two
                ' branches are identical, so a change to one needs the same change in the other.
                If GrOrgEd = DaNe.Ne Then
                    ' The conversion rule is the same for every named price field. When SoDanok
                    ' and DaliDanok are both "D", or both something else, the raw field is used.
                    ' SoDanok "D" with DaliDanok not "D" multiplies by (1+ProcOsn/100), and the
                    ' reverse divides by it. For example, DogCena 100 with ProcOsn 18 gives 118 in
                    ' the first case and about 84.75 in the second. Only the exact value "D"
                    ' counts; anything else takes the other branch.
                    If stKoiCeni(i).ImePole = "DogCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Dogcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Dogcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Dogcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Dogcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Dogcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Dogcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Dogcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Dogcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        ' Ceni marks that the slot matched a known price field. Only then is the
                        ' slot's caption formula overwritten after the branch.
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "MalCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Malcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Malcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Malcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Malcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Malcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Malcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Malcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Malcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "GotCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Gotcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Gotcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Gotcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Gotcena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Gotcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Gotcena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Gotcena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Gotcena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "SpeCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.SpeCena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.SpeCena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.SpeCena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.SpeCena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.SpeCena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.SpeCena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.SpeCena}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.SpeCena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "Nabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Nabavna}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Nabavna}*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Nabavna}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Nabavna}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_soart_zaliha_oe.Nabavna}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Nabavna}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "{sp_soart_zaliha_oe.Nabavna}"
                                fCenaSoOsnova = "{sp_soart_zaliha_oe.Nabavna}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    Else
                        ' For "Cena" the tax state comes from each record's DanCena, not from
                        ' stKoiCeni(i).DaliDanok, so Crystal decides per row. For example, with
                        ' SoDanok "D", a row with DanCena "N", Cena 50 and ProcOsn 5 shows 52.5,
                        ' while a row with DanCena "D" shows 50. If ImePole matches none of the
                        ' listed names, fCena stays empty and Ceni stays False.
                        If stKoiCeni(i).ImePole = "Cena" Then
                            If SoDanok = "D" Then
                                fCena = "if {sp_soart_zaliha_oe.DanCena}=""D"" then {sp_soart_zaliha_oe.Cena} else {sp_soart_zaliha_oe.Cena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)"
                                fCenaSoOsnova = "if {sp_soart_zaliha_oe.DanCena}=""D"" then {sp_soart_zaliha_oe.Cena}*{sp_soart_zaliha_oe.ImaKomerc} else {sp_soart_zaliha_oe.Cena}*(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc}"
                            Else
                                fCena = "if {sp_soart_zaliha_oe.DanCena}=""D"" then {sp_soart_zaliha_oe.Cena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100) else {sp_soart_zaliha_oe.Cena}"
                                fCenaSoOsnova = "if {sp_soart_zaliha_oe.DanCena}=""D"" then {sp_soart_zaliha_oe.Cena}/(1+{sp_soart_zaliha_oe.ProcOsn}/100)*{sp_soart_zaliha_oe.ImaKomerc} else {sp_soart_zaliha_oe.Cena}*{sp_soart_zaliha_oe.ImaKomerc}"
                            End If
                            Ceni = True
                        End If
                    End If
                Else
                    ' This branch repeats the rules above on sp_Cenovnik_Gr_Orged fields: a raw
                    ' field when both flags agree, multiply when only SoDanok is "D", divide when
                    ' only DaliDanok is "D", and ImaKomerc as the extra factor in the second
                    ' formula.
                    If stKoiCeni(i).ImePole = "DogCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Dogcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Dogcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Dogcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Dogcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Dogcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Dogcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Dogcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Dogcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "MalCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Malcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Malcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Malcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Malcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Malcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Malcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Malcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Malcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "GotCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Gotcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Gotcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Gotcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Gotcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Gotcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Gotcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Gotcena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Gotcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "SpeCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.SpeCena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.SpeCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.SpeCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.SpeCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.SpeCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.SpeCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.SpeCena}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.SpeCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    ElseIf stKoiCeni(i).ImePole = "Nabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Nabavna}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Nabavna}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Nabavna}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Nabavna}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(i).DaliDanok = "D" Then
                                fCena = "{sp_Cenovnik_Gr_Orged.Nabavna}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Nabavna}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "{sp_Cenovnik_Gr_Orged.Nabavna}"
                                fCenaSoOsnova = "{sp_Cenovnik_Gr_Orged.Nabavna}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        Ceni = True
                    Else
                        ' As in the other branch, "Cena" defers the tax decision to each record's
                        ' DanCena value in sp_Cenovnik_Gr_Orged.
                        If stKoiCeni(i).ImePole = "Cena" Then
                            If SoDanok = "D" Then
                                fCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena} else {sp_Cenovnik_Gr_Orged.Cena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                fCenaSoOsnova = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}*{sp_Cenovnik_Gr_Orged.ImaKomerc} else {sp_Cenovnik_Gr_Orged.Cena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                fCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100) else {sp_Cenovnik_Gr_Orged.Cena}"
                                fCenaSoOsnova = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc} else {sp_Cenovnik_Gr_Orged.Cena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                            Ceni = True
                        End If
                    End If
                End If
                ' Both price formulas are written for every slot, matched or not. An unmatched
                ' slot ends up with empty price formulas but keeps its old caption, because the
                ' caption is set only when Ceni is True.
                ObCeni(i).Text = fCena
                ObCeniSoOsnova(i).Text = fCenaSoOsnova

                If Ceni = True Then
                    [oF](i) = oFormulas(i)
                    ' The caption becomes a Crystal string literal by wrapping ImeCena in double
                    ' quotes. For example, ImeCena Retail yields the formula text "Retail" with
                    ' quotes. The name is inserted as is between the quotes.
                    [oF](i).Text = """" & stKoiCeni(i).ImeCena & """"
                End If

            Next i

            ' Fresh value objects are created for each parameter, so no value object is shared
            ' between two parameters.
            pvPocnuva = New ParameterDiscreteValue
            pvPrikZaliha = New ParameterDiscreteValue
            pvGrpBy = New ParameterDiscreteValue
            pvPodr = New ParameterDiscreteValue

            ' The DaNe choice is turned into the "D" or "N" string that the PrikPodg parameter
            ' receives.
            If PocnuvaSo = DaNe.Da Then
                pvPocnuva.Value = "D"
            Else
                pvPocnuva.Value = "N"
            End If
            ' pvCollection is shared by the whole class. Clearing it before each Add means each
            ' parameter receives exactly one current value. Without the Clear, values meant for
            ' earlier parameters would be applied as well.
            pvCollection.Clear()
            pvCollection.Add(pvPocnuva)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            ' sGrpBy, sPrikZaliha and Podr are passed to their parameters unchanged, with no
            ' checking here.
            pvGrpBy.Value = sGrpBy
            pvCollection.Clear()
            pvCollection.Add(pvGrpBy)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            pvPrikZaliha.Value = sPrikZaliha
            pvCollection.Clear()
            pvCollection.Add(pvPrikZaliha)
            oRpt.DataDefinition.ParameterFields("PrikZaliha").ApplyCurrentValues(pvCollection)

            pvPodr.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pvPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            sSelForm = ""
            ' The selection formula is built by string concatenation and keeps records whose
            ' @Vl-Iz formula lies between the two bounds, both ends included. For example, bounds
            ' 0 and 100 produce {@Vl-Iz}>=0 and {@Vl-Iz}<=100. It replaces any selection formula
            ' the report had before.
            sSelForm = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
            oRpt.DataDefinition.RecordSelectionFormula = sSelForm

        End If

    End Sub

    ''' <summary>
    ''' Passes four strings unchanged to the report parameters with the same names. Like Cenovnik,
    ''' it acts only for the E, P, G and XLS outputs.
    ''' </summary>
    Public Sub CeniPoOe(ByVal SoProdCeni As String, ByVal SoFiksniCeni As String, ByVal SoPoslNabCeni As String, ByVal SoRazlCeni As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pvSPC, pvSFC, pvSPNC, pvSRC As ParameterDiscreteValue
            pvSPC = New ParameterDiscreteValue
            pvSFC = New ParameterDiscreteValue
            pvSPNC = New ParameterDiscreteValue
            pvSRC = New ParameterDiscreteValue

            pvSPC.Value = SoProdCeni
            ' The same clear-then-add pattern on the shared pvCollection keeps each parameter to a
            ' single value.
            pvCollection.Clear()
            pvCollection.Add(pvSPC)
            oRpt.DataDefinition.ParameterFields("SoProdCeni").ApplyCurrentValues(pvCollection)

            pvSFC.Value = SoFiksniCeni
            pvCollection.Clear()
            pvCollection.Add(pvSFC)
            oRpt.DataDefinition.ParameterFields("SoFiksniCeni").ApplyCurrentValues(pvCollection)

            pvSPNC.Value = SoPoslNabCeni
            pvCollection.Clear()
            pvCollection.Add(pvSPNC)
            oRpt.DataDefinition.ParameterFields("SoPoslNabCeni").ApplyCurrentValues(pvCollection)

            pvSRC.Value = SoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(pvSRC)
            oRpt.DataDefinition.ParameterFields("SoRazlCeni").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    '27.02.2009 distribucija po orgedinici
    Public Sub IzvDistr(ByVal PrethPromet As Decimal)
        ' Stores the previous turnover and, unless this is a draft print, passes it to the
        ' PrethPromet report parameter.
        Dim pvPrethPromet As ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            ' UplatenPromet is set before the draft check, so it receives the value even when the
            ' report parameter is skipped.
            UplatenPromet = PrethPromet

            ' When output is P and DraftDali is set, the empty branch leaves the PrethPromet
            ' parameter as it was and changes nothing in oRpt.
            If sOutput = "P" AndAlso DraftDali Then
            Else
                pvPrethPromet = New ParameterDiscreteValue
                pvCollection.Clear()

                ' The Decimal is stored as the parameter value itself, so the report gets the
                ' number as it is, not text.
                pvPrethPromet.Value = PrethPromet
                pvCollection.Add(pvPrethPromet)
                oRpt.DataDefinition.ParameterFields("PrethPromet").ApplyCurrentValues(pvCollection)


            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores PrikPrSost in sPrikSost and, unless this is a draft print, also applies it to the
    ''' PrikPrSost report parameter.
    ''' </summary>
    Public Sub PerIzvMag(ByVal PrikPrSost As String)
        Dim pvsPrikPrSost As ParameterDiscreteValue

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' sPrikSost is assigned before the draft test, so the field is updated even when the
            ' report parameter is left untouched.
            sPrikSost = PrikPrSost
            '13.05.2012
            If sOutput = "P" AndAlso DraftDali Then

            Else
                ' This path runs only when output is not P or DraftDali is False. It follows the
                ' same single-value pattern on pvCollection as the other parameters.
                pvsPrikPrSost = New ParameterDiscreteValue
                pvCollection.Clear()

                pvsPrikPrSost.Value = PrikPrSost
                pvCollection.Add(pvsPrikPrSost)
                oRpt.DataDefinition.ParameterFields("PrikPrSost").ApplyCurrentValues(pvCollection)


            End If
        End If
    End Sub

End Class
