' Fills in Crystal Reports parameters, group formulas, record selection formulas and the date sort
' order for material overview and card reports before they are output. Every public method first
' checks sOutput and does nothing unless it is E, P, G or XLS, so callers may call them
' unconditionally. Each value travels through the shared pvCollection: it is cleared, given one
' new ParameterDiscreteValue and applied to one named parameter of oRpt. The card methods also
' point the report's first sort field at Datum_Dok and take its direction from RO. oRpt must
' already hold a loaded report whose parameter, formula and field names match the ones used here,
' because each name is looked up directly.
Option Strict Off
Option Explicit On 
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Sends two price captions, their tax flags and the VAT display flag to the report. The
    ''' parameter names do not follow the argument names: DalieSoDanok1 goes to DanokCena1 and
    ''' DalieSoDanok2 goes to DanokCena2, so swapping the arguments changes which price gets which
    ''' tax flag. All five values are passed exactly as given, with no checking or trimming.
    ''' </summary>
    Public Sub DevKalk(ByVal sImeCena1 As String, ByVal DalieSoDanok1 As String, ByVal sImeCena2 As String, ByVal DalieSoDanok2 As String, ByVal PrikVkDDV As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue
            Dim StrIme3 As New ParameterDiscreteValue
            Dim StrIme4 As New ParameterDiscreteValue
            Dim StrIme5 As New ParameterDiscreteValue

            ' Cleared before each parameter, so each ApplyCurrentValues below receives only its
            ' own value.
            pvCollection.Clear()

            StrIme1.Value = sImeCena1
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("ImeCena1").ApplyCurrentValues(pvCollection)

            StrIme2.Value = sImeCena2
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("ImeCena2").ApplyCurrentValues(pvCollection)

            StrIme3.Value = DalieSoDanok1
            pvCollection.Clear()
            pvCollection.Add(StrIme3)
            oRpt.DataDefinition.ParameterFields("DanokCena1").ApplyCurrentValues(pvCollection)

            StrIme4.Value = DalieSoDanok2
            pvCollection.Clear()
            pvCollection.Add(StrIme4)
            oRpt.DataDefinition.ParameterFields("DanokCena2").ApplyCurrentValues(pvCollection)

            StrIme5.Value = PrikVkDDV
            pvCollection.Clear()
            pvCollection.Add(StrIme5)
            oRpt.DataDefinition.ParameterFields("PrikVkDDV").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Sets up the stock overview or card report: the grouping, whether item lines are shown, two
    ''' captions, one flag that depends on KojIzv, and the row filter. sImeProc is used as the table
    ''' prefix inside the GroupBy formula text. KojIzv decides both which extra parameter is sent
    ''' and which selection formula is built.
    ''' </summary>
    Public Sub SostKons(ByVal sImeProc As String, ByVal GrupPo As GrupirajPo, ByVal KojaSost As KojaZaliha, ByVal Stavki As DaNe, ByVal Opis1 As String, ByVal Opis2 As String, ByVal KojIzv As String, ByVal VlezIzlez As String, ByVal sBTezina As String)
        Dim oFFDefs As FormulaFieldDefinitions
        Dim oFFDef As FormulaFieldDefinition
        Dim StrIme1 As ParameterDiscreteValue, StrIme2 As ParameterDiscreteValue, StrIme3 As ParameterDiscreteValue, StrIme4 As ParameterDiscreteValue, StrIme5 As ParameterDiscreteValue, StrIme6 As ParameterDiscreteValue
        Dim Selekcija As String
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            StrIme1 = New ParameterDiscreteValue
            StrIme5 = New ParameterDiscreteValue
            StrIme2 = New ParameterDiscreteValue
            StrIme3 = New ParameterDiscreteValue
            StrIme6 = New ParameterDiscreteValue
            StrIme4 = New ParameterDiscreteValue
            ' The formula definitions are needed only to rewrite the GroupBy formula in the
            ' article and customs number cases.
            oFFDefs = oRpt.DataDefinition.FormulaFields

            ' The parameter letter and the formula text change together. With sImeProc equal to
            ' Zal, the article case sends A and sets the formula to {Zal.Sifra_Art}, and the other
            ' case sends C with {Zal.CarBroj}.
            If GrupPo = GrupirajPo.PoArtkl Then
                StrIme1.Value = "A"
                oFFDef = oFFDefs.Item("GroupBy")
                oFFDef.Text = "{" & sImeProc & ".Sifra_Art}"
            ElseIf GrupPo = GrupirajPo.PoNisto Then
                StrIme1.Value = "C"
                oFFDef = oFFDefs.Item("GroupBy")
                oFFDef.Text = "{" & sImeProc & ".CarBroj}"
            Else
                ' In this case only the letter E is sent, and the GroupBy formula keeps whatever
                ' text the report already has.
                StrIme1.Value = "E"
            End If
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)

            ' DaNe.Da becomes D for PrikStavki, and any other DaNe value becomes N.
            If Stavki = DaNe.Da Then
                StrIme5.Value = "D"
            Else
                StrIme5.Value = "N"
            End If
            pvCollection.Clear()
            pvCollection.Add(StrIme5)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)

            StrIme2.Value = Opis1
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            StrIme3.Value = Opis2
            pvCollection.Clear()
            pvCollection.Add(StrIme3)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            ' KojIzv is compared as an exact string. Pecati sends VlIzl, Kartica sends
            ' PrikBTezina, and any other value sends neither parameter, although both StrIme4 and
            ' StrIme6 are still created.
            If KojIzv = "Pecati" Then
                StrIme4.Value = VlezIzlez
                pvCollection.Clear()
                pvCollection.Add(StrIme4)
                oRpt.DataDefinition.ParameterFields("VlIzl").ApplyCurrentValues(pvCollection)
            ElseIf KojIzv = "Kartica" Then
                StrIme6.Value = sBTezina
                pvCollection.Clear()
                pvCollection.Add(StrIme6)
                oRpt.DataDefinition.ParameterFields("PrikBTezina").ApplyCurrentValues(pvCollection)
            End If

            ' Pozitivni keeps every nonzero row, negative ones included; Nula keeps the rows with
            ' both zero, so no row passes both. Card reports test only {@VrSost}.
            If KojaSost = KojaZaliha.Pozitivni Then
                ' Card reports filter on the {@VrSost} formula, while every other report kind
                ' tests {@Vrednost} and {@Kolicina} together.
                If KojIzv = "Kartica" Then
                    Selekcija = "{@VrSost} <> 0"
                Else
                    Selekcija = "{@Vrednost} <> 0 or {@Kolicina} <> 0"
                End If
            ElseIf KojaSost = KojaZaliha.Nula Then
                If KojIzv = "Kartica" Then
                    Selekcija = "{@VrSost} = 0"
                Else
                    Selekcija = "{@Vrednost}= 0 and {@Kolicina} = 0"
                End If
            End If
            ' Assigning the formula replaces the report's whole record selection, so the row
            ' filter comes only from KojaSost and KojIzv in this call.
            oRpt.DataDefinition.RecordSelectionFormula = Selekcija

        End If
    End Sub

    ''' <summary>
    ''' Sets only the caption parameters Opis1 and Opis2. SostKons sets these same two parameters
    ''' along with its other options, so when both methods run on one report, the captions from the
    ''' later call are the ones applied.
    ''' </summary>
    Public Sub DodOpis(ByVal Opis1 As String, ByVal Opis2 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue

            pvCollection.Clear()

            StrIme1.Value = Opis1
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()

            StrIme2.Value = Opis2
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends the report kind and the empty-partner flag as plain strings. Both are passed through
    ''' unchanged, and their values are not checked here.
    ''' </summary>
    Public Sub PrCenpoKom(ByVal KojIzv As String, ByVal PrazenKomint As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue

            pvCollection.Clear()

            StrIme1.Value = KojIzv
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("KojIzv").ApplyCurrentValues(pvCollection)

            StrIme2.Value = PrazenKomint
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("PrazenKomint").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Clears the shared pvCollection first, so ImaKomint receives only its own value.
    ''' </summary>
    Public Sub SostAmb(ByVal ImaKomint As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrImaKomint As New ParameterDiscreteValue
            StrImaKomint.Value = ImaKomint
            pvCollection.Clear()
            pvCollection.Add(StrImaKomint)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Each parameter receives only its own value.
    ''' </summary>
    Public Sub PFTros(ByVal sPoArt As String, ByVal sStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrPoArt As New ParameterDiscreteValue
            Dim StrStavki As New ParameterDiscreteValue

            StrPoArt.Value = sPoArt
            pvCollection.Clear()
            pvCollection.Add(StrPoArt)
            oRpt.DataDefinition.ParameterFields("PoArtikal").ApplyCurrentValues(pvCollection)

            StrStavki.Value = sStavki
            pvCollection.Clear()
            pvCollection.Add(StrStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Each caption goes to its own parameter alone.
    ''' </summary>
    Public Sub Opis23(ByVal Opis2 As String, ByVal Opis3 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue

            StrIme1.Value = Opis2
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            StrIme2.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets up a card report in three steps: it sends the ImaOrgEd flag, then sends the four
    ''' Decimal totals to Vlez, Izlez, Vr_Vlez and Vr_Izlez, then sets the date sort. The totals are
    ''' applied exactly as the caller supplies them; nothing here computes or rounds them.
    ''' </summary>
    Public Sub KartAmb(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RO As String, ByVal ImaOrgEd As String)
        Dim SortByDatum As FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrVlez As New ParameterDiscreteValue
            Dim StrIzlez As New ParameterDiscreteValue
            Dim StrVrVlez As New ParameterDiscreteValue
            Dim StrVrIzlez As New ParameterDiscreteValue
            Dim StrOrgEd As New ParameterDiscreteValue

            StrOrgEd.Value = ImaOrgEd
            pvCollection.Clear()
            pvCollection.Add(StrOrgEd)
            oRpt.DataDefinition.ParameterFields("ImaOrgEd").ApplyCurrentValues(pvCollection)
            ' Clearing after ImaOrgEd keeps that flag out of the later parameters; each total gets
            ' only its own value.
            pvCollection.Clear()

            StrVlez.Value = KolVl
            pvCollection.Add(StrVlez)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)

            StrIzlez.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(StrIzlez)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)

            StrVrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(StrVrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            StrVrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(StrVrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)

            ' The sort always uses Datum_Dok from the first table of the report's database. The
            ' report therefore needs that field in table 0 and at least one sort field already
            ' defined, because SortFields(0) is reassigned here rather than added.
            SortByDatum = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = SortByDatum

            ' Only an RO equal to O gives a descending order, newest documents first. Every other
            ' RO value falls to the ascending branch, so an unexpected code silently sorts oldest
            ' first.
            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same as KartAmb without ImaOrgEd; each total gets only its own value.
    ''' </summary>
    Public Sub KArt(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RO As String)
        Dim SortByDatum As FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrVlez As New ParameterDiscreteValue
            Dim StrIzlez As New ParameterDiscreteValue
            Dim StrVrVlez As New ParameterDiscreteValue
            Dim StrVrIzlez As New ParameterDiscreteValue


            ' This first Clear matters because pvCollection is shared and may still hold the value
            ' applied by an earlier call on the same report.
            pvCollection.Clear()

            StrVlez.Value = KolVl
            pvCollection.Add(StrVlez)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)

            StrIzlez.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(StrIzlez)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)

            StrVrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(StrVrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            StrVrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(StrVrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)

            SortByDatum = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = SortByDatum

            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets only the date sort and sends no parameters. RO works the same way as in KartAmb, and
    ''' SortFields(0) must already exist in the report.
    ''' </summary>
    Public Sub KartArtVar1(ByVal RO As String)
        Dim SortByDatum As FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            SortByDatum = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = SortByDatum

            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sends fifteen parameters, then sets the date sort the same way as KartAmb. Several parameter
    ''' names differ from the argument names: RazlNeto goes to TAR1, RazlDan to TAR2, sSoDDV to VI,
    ''' sSoRazlCeni to DaliSub, PrCena to ProdCena and PrikMagCeni to PoMagCeni. When changing this
    ''' method, keep these pairings rather than matching by position.
    ''' </summary>
    Public Sub KArtNabCeni(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RazlNeto As Decimal, ByVal RazlDan As Decimal, ByVal sSoDDV As String, ByVal sSoRazlCeni As String, ByVal PrCena As String, ByVal RO As String, ByVal PrikMagCeni As String, ByVal ImaKomint As String, ByVal RazlVlez As Decimal, ByVal RazlIzlez As Decimal, ByVal DDVBroj As String, ByVal SoartCena As Decimal)
        Dim SortByDatum As FieldDefinition
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrVlez As New ParameterDiscreteValue
            Dim StrIzlez As New ParameterDiscreteValue
            Dim StrVrVlez As New ParameterDiscreteValue
            Dim StrVrIzlez As New ParameterDiscreteValue
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue
            Dim StrIme3 As New ParameterDiscreteValue
            Dim StrIme4 As New ParameterDiscreteValue
            Dim StrIme5 As New ParameterDiscreteValue
            Dim StrIme6 As New ParameterDiscreteValue
            Dim StrIme7 As New ParameterDiscreteValue
            Dim StrIme8 As New ParameterDiscreteValue
            Dim StrIme9 As New ParameterDiscreteValue
            Dim StrIme10 As New ParameterDiscreteValue
            Dim StrIme11 As New ParameterDiscreteValue

            ' The numbers on the StrIme variables do not follow the sending order. For example,
            ' StrIme4 carries RazlNeto to TAR1 and StrIme10 carries RazlVlez. Each holder is used
            ' for exactly one parameter.
            StrIme1.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            StrIme4.Value = RazlNeto
            pvCollection.Clear()
            pvCollection.Add(StrIme4)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            StrIme5.Value = RazlDan
            pvCollection.Clear()
            pvCollection.Add(StrIme5)
            oRpt.DataDefinition.ParameterFields("TAR2").ApplyCurrentValues(pvCollection)

            StrIme7.Value = sSoDDV
            pvCollection.Clear()
            pvCollection.Add(StrIme7)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)

            StrIme3.Value = sSoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(StrIme3)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            StrIme6.Value = PrCena
            pvCollection.Clear()
            pvCollection.Add(StrIme6)
            oRpt.DataDefinition.ParameterFields("ProdCena").ApplyCurrentValues(pvCollection)

            StrIme9.Value = PrikMagCeni
            pvCollection.Clear()
            pvCollection.Add(StrIme9)
            oRpt.DataDefinition.ParameterFields("PoMagCeni").ApplyCurrentValues(pvCollection)

            StrIme2.Value = ImaKomint
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)

            ' This Clear splits the option group from the numeric group.
            pvCollection.Clear()

            StrVlez.Value = KolVl
            pvCollection.Add(StrVlez)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)

            StrIzlez.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(StrIzlez)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)

            StrVrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(StrVrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)
            StrVrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(StrVrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)

            ' Because each Clear isolates its own value, these last three Decimal parameters could
            ' be applied in any order without affecting one another.
            StrIme10.Value = RazlVlez
            pvCollection.Clear()
            pvCollection.Add(StrIme10)
            oRpt.DataDefinition.ParameterFields("RazlVlez").ApplyCurrentValues(pvCollection)

            StrIme8.Value = RazlIzlez
            pvCollection.Clear()
            pvCollection.Add(StrIme8)
            oRpt.DataDefinition.ParameterFields("RazlIzlez").ApplyCurrentValues(pvCollection)

            StrIme11.Value = SoartCena
            pvCollection.Clear()
            pvCollection.Add(StrIme11)
            oRpt.DataDefinition.ParameterFields("SoartCena").ApplyCurrentValues(pvCollection)

            ' This is the same sort rule as the other card methods: Datum_Dok from table 0, with
            ' descending order only when RO equals O.
            SortByDatum = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = SortByDatum

            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trims each caption before sending it, so leading and trailing spaces never reach Opis3
    ''' through Opis6. Because Trim is called on each argument, none of the four may be Nothing, or
    ''' the call fails before the parameters that follow it are set.
    ''' </summary>
    Public Sub Opis3456(ByVal Opis3 As String, ByVal Opis4 As String, ByVal Opis5 As String, ByVal Opis6 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue
            Dim StrIme3 As New ParameterDiscreteValue
            Dim StrIme4 As New ParameterDiscreteValue

            StrIme1.Value = Opis3.Trim
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            StrIme2.Value = Opis4.Trim
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            StrIme3.Value = Opis5.Trim
            pvCollection.Clear()
            pvCollection.Add(StrIme3)
            oRpt.DataDefinition.ParameterFields("Opis5").ApplyCurrentValues(pvCollection)

            StrIme4.Value = Opis6.Trim
            pvCollection.Clear()
            pvCollection.Add(StrIme4)
            oRpt.DataDefinition.ParameterFields("Opis6").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub ZalSoSerBr(ByVal Stavki As String, ByVal Danok As String, ByVal sPrikLok As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal Podred As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue
            Dim StrIme3 As New ParameterDiscreteValue
            Dim StrIme4 As New ParameterDiscreteValue
            Dim StrIme5 As New ParameterDiscreteValue
            Dim StrIme11 As New ParameterDiscreteValue

            Dim Selekcija As String
            ' An empty bound is replaced with a wide literal, so that side of the range does not
            ' filter. Nothing also counts as empty here, because VB string equality treats Nothing
            ' as empty. The bounds are pasted into the formula text unchanged, so they must
            ' already be valid numeric literals for a Crystal formula.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"

            StrIme2.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            StrIme1.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            StrIme3.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(StrIme3)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            StrIme4.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(StrIme4)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)


            StrIme5.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(StrIme5)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)


            StrIme11.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(StrIme11)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            Selekcija = ""
            ' The range is inclusive at both ends. For example, KolicOd 5 with an empty KolicDo
            ' gives {@Vl-Iz}>=5 and {@Vl-Iz}<=9999999999999999999.99, which replaces any earlier
            ' record selection on the report.
            Selekcija = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
            oRpt.DataDefinition.RecordSelectionFormula = Selekcija
        End If
    End Sub


    ''' <summary>
    ''' Each parameter receives only its own value.
    ''' </summary>
    Public Sub PromArtSerBr(ByVal Podred As String, ByVal SoStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim StrIme1 As New ParameterDiscreteValue
            Dim StrIme2 As New ParameterDiscreteValue
            ' SoStavki goes to Stavki and Podred goes to Podred, the same parameter names that
            ' ZalSoSerBr fills.
            StrIme1.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(StrIme1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            StrIme2.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(StrIme2)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
        End If
    End Sub

End Class
