Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst


    ''' <summary>
    ''' Passes the stock-on-date options to the report and adds a quantity range filter whose form
    ''' depends on sImeRep. Every name passed to ParameterFields must match a parameter defined in
    ''' the loaded report.
    ''' </summary>
    Public Sub ZalDat(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal SoDanok As String, ByVal Podred As String, ByVal PrikPoEdMera As String, ByVal PrikUL As String, ByVal PrikVredn As String, ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal sImeRep As String)
        ' Only the E, P, G and XLS outputs touch the report. For any other sOutput the method does
        ' nothing.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then


            ' Each report parameter gets its own ParameterDiscreteValue object. They are filled
            ' and applied one at a time below, each going through the shared pvCollection.
            Dim SoStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPakuvParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikTezinaParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim KojaCenaParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim DalieSoDanokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim SoDanokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PodredParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPoEdMeraParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikULParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikVreddnParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikLokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikImeArt2Param As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' An empty bound is widened to a very large literal so the formula always has both
            ' comparisons. A single bound then acts as an open range on the other side.
            If KolicOd = "" Then
                ' KolicOd is passed ByVal, so replacing it here changes only the local copy and
                ' the caller keeps its empty string. Example: KolicOd "" and KolicDo "50" become
                ' "-9999999999999999999.99" and "50", which keeps every quantity up to 50.
                KolicOd = "-9999999999999999999.99"
            End If
            If KolicDo = "" Then
                ' The same widening applies on the upper side. With KolicOd "10" and KolicDo "",
                ' the filter becomes at least 10 with no practical ceiling.
                KolicDo = "9999999999999999999.99"
            End If

            ' Each block follows one pattern: set the value, empty the shared pvCollection, add
            ' the single value, then apply the collection to the named parameter. The Clear is
            ' needed because pvCollection is reused for every parameter. Without it, the
            ' collection passed on would still hold the values added for the parameters set
            ' before.
            SoDanokParam.Value = SoDanok
            pvCollection.Clear()
            pvCollection.Add(SoDanokParam)
            ' oRpt must already hold the loaded report whenever one of the four outputs is
            ' selected. If oRpt is Nothing, this member access raises a NullReferenceException
            ' before any parameter is set.
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            ' The string given to ParameterFields is what the report sees, not the variable name.
            ' In this method each argument goes to a parameter of the same name, but other methods
            ' here map arguments to differently named parameters.
            SoStavParam.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(SoStavParam)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            PrikPakuvParam.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(PrikPakuvParam)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PrikTezinaParam.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(PrikTezinaParam)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            KojaCenaParam.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(KojaCenaParam)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            DalieSoDanokParam.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(DalieSoDanokParam)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            PodredParam.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(PodredParam)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            PrikPoEdMeraParam.Value = PrikPoEdMera
            pvCollection.Clear()
            pvCollection.Add(PrikPoEdMeraParam)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            PrikULParam.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(PrikULParam)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            ' The local is spelled PrikVreddnParam while the report parameter is PrikVredn. Only
            ' the string passed to ParameterFields matters to the report.
            PrikVreddnParam.Value = PrikVredn
            pvCollection.Clear()
            pvCollection.Add(PrikVreddnParam)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            PrikLokParam.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(PrikLokParam)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)


            PrikImeArt2Param.Value = PrikImeArt2
            pvCollection.Clear()
            pvCollection.Add(PrikImeArt2Param)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' FinSelectFla stays empty unless one of the three report names below matches. In that
            ' case neither selection formula is assigned, so the report keeps whatever selection
            ' it was loaded with.
            Dim FinSelectFla As String = ""

            ' The report name decides how the bounds apply. crZalNaDatum filters groups on the sum
            ' per {@Podred}, crZalNaDatumBezVredn filters single records, and crZalNaDatumPoArt
            ' filters groups on the sum per {@GroupBy}. Any other name gets no quantity filter,
            ' and KolicOd and KolicDo are then ignored.
            If sImeRep = "crZalNaDatum" Then
                ' The bounds go into the formula text as given, so they must be numeric literals
                ' in Crystal formula syntax. Example: 10 and 50 give "Sum ({@Vl-Iz},
                ' {@Podred})>=10 and Sum ({@Vl-Iz}, {@Podred})<=50".
                FinSelectFla = "Sum ({@Vl-Iz}, {@Podred})>=" & KolicOd & " and Sum ({@Vl-Iz}, {@Podred})<=" & KolicDo
                ' Setting GroupSelectionFormula replaces the whole group selection, so any group
                ' filter stored in the report is lost. Groups whose sum falls outside the range
                ' are dropped, while records inside a kept group are not filtered one by one.
                oRpt.DataDefinition.GroupSelectionFormula = FinSelectFla
            ElseIf sImeRep = "crZalNaDatumBezVredn" Then
                ' Here the same bounds test each record's {@Vl-Iz} directly. Example: KolicOd ""
                ' and KolicDo "0" give "{@Vl-Iz}>=-9999999999999999999.99 and {@Vl-Iz}<=0", which
                ' keeps records with zero or negative quantity.
                FinSelectFla = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
                ' This sets the record selection, not the group selection, so any group selection
                ' the report carries is left as it was.
                oRpt.DataDefinition.RecordSelectionFormula = FinSelectFla
            ElseIf sImeRep = "crZalNaDatumPoArt" Then
                ' Example: KolicOd "1" and KolicDo "" give "Sum ({@Vl-Iz}, {@GroupBy})>=1 and Sum
                ' ({@Vl-Iz}, {@GroupBy})<=9999999999999999999.99", which drops groups whose total
                ' is below 1.
                FinSelectFla = "Sum ({@Vl-Iz}, {@GroupBy})>=" & KolicOd & " and Sum ({@Vl-Iz}, {@GroupBy})<=" & KolicDo
                oRpt.DataDefinition.GroupSelectionFormula = FinSelectFla
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes the two-database stock options to the report and, when KojaZal is given, filters
    ''' articles by the sign of their summed quantity.
    ''' </summary>
    Public Sub ZalDveBazi(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal SoDanok As String, ByVal Podred As String, ByVal PrikPoEdMera As String, ByVal PrikUL As String, ByVal PrikVredn As String, ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal sImeRep As String, ByVal sPocSo As String, ByVal sPrikZaedno As String, ByVal KojaZal As String)
        ' ZalDveBazi uses the same output guard, the same clear-add-apply pattern and the same
        ' shared pvCollection and oRpt as ZalDat. It adds two more parameters and a sign filter on
        ' the summed quantity.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            ' Without a match below, any other non-empty KojaZal keeps only articles whose summed
            ' quantity is exactly zero.
            Dim sUslov As String = "=0"

            ' There are fourteen discrete values here, one for each report parameter applied
            ' below.
            Dim SoStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPakuvParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikTezinaParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim KojaCenaParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim DalieSoDanokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim SoDanokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PodredParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPoEdMeraParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikULParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikVreddnParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikLokParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikImeArt2Param As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PodGrupParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikZaedno As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' S keeps non-zero stock, N keeps negative stock and P keeps positive stock, all
            ' judged on the sum per {@Artikal}.
            If KojaZal = "S" Then
                ' The comparison is chosen before any parameter is applied, but it is only used at
                ' the end, after all fourteen parameters are set.
                sUslov = "<>0"
            ElseIf KojaZal = "N" Then
                sUslov = "<0"
            ElseIf KojaZal = "P" Then
                sUslov = ">0"
            End If

            ' The first twelve parameters go to the same report names as in ZalDat, so a report
            ' used here must define all of those names as well as SoGrPodg and PrikZaedno.
            SoDanokParam.Value = SoDanok
            pvCollection.Clear()
            pvCollection.Add(SoDanokParam)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            SoStavParam.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(SoStavParam)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            PrikPakuvParam.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(PrikPakuvParam)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            PrikTezinaParam.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(PrikTezinaParam)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            KojaCenaParam.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(KojaCenaParam)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            DalieSoDanokParam.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(DalieSoDanokParam)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            PodredParam.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(PodredParam)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            PrikPoEdMeraParam.Value = PrikPoEdMera
            pvCollection.Clear()
            pvCollection.Add(PrikPoEdMeraParam)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            PrikULParam.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(PrikULParam)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            PrikVreddnParam.Value = PrikVredn
            pvCollection.Clear()
            pvCollection.Add(PrikVreddnParam)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            PrikLokParam.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(PrikLokParam)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)


            PrikImeArt2Param.Value = PrikImeArt2
            pvCollection.Clear()
            pvCollection.Add(PrikImeArt2Param)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' sPocSo feeds the report parameter named SoGrPodg.
            PodGrupParam.Value = sPocSo
            pvCollection.Clear()
            pvCollection.Add(PodGrupParam)
            oRpt.DataDefinition.ParameterFields("SoGrPodg").ApplyCurrentValues(pvCollection)

            ' This local is named PrikZaedno, like the report parameter, without the Param suffix
            ' the others carry.
            PrikZaedno.Value = sPrikZaedno
            pvCollection.Clear()
            pvCollection.Add(PrikZaedno)
            oRpt.DataDefinition.ParameterFields("PrikZaedno").ApplyCurrentValues(pvCollection)

            ' An empty KojaZal sets no group selection, so all articles are shown.
            If KojaZal <> "" Then
                Dim FinSelectFla As String = ""
                ' Example: KojaZal "N" gives "Sum ({@Vl-Iz}, {@Artikal})<0".
                FinSelectFla = "Sum ({@Vl-Iz}, {@Artikal})" & sUslov
                ' Setting the group selection replaces any group filter the report had. The sum
                ' runs per {@Artikal}, so an article with movements of +5 and -5 sums to 0. It is
                ' kept by the default "=0" and dropped by S, N and P.
                oRpt.DataDefinition.GroupSelectionFormula = FinSelectFla
            End If
        End If

    End Sub


    ''' <summary>
    ''' Sets the tax flag and the price choice for the price-list report.
    ''' </summary>
    Public Sub BlanpopLst(ByVal Cena As String, ByVal Danok As String)
        ' Only these four output codes push values into oRpt. For any other sOutput the call
        ' returns without touching the report.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim KojaCenaParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim DaliSubParam As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' Danok feeds the report parameter named SoDanok.
            DaliSubParam.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(DaliSubParam)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            ' Cena is held in a variable named KojaCenaParam, but it feeds the report parameter
            ' named Stavki, not KojaCena. The report used with this method must define both Stavki
            ' and SoDanok.
            KojaCenaParam.Value = Cena
            pvCollection.Clear()
            pvCollection.Add(KojaCenaParam)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If

    End Sub
    ''' <summary>
    ''' Sets the single ImaOrgEd parameter.
    ''' </summary>
    Public Sub SpAmb(ByVal ImaOrgEd As String)
        ' As elsewhere, pvCollection is cleared before the add so that ImaOrgEd receives exactly
        ' one value.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim ImaOrgEdParam As New CrystalDecisions.Shared.ParameterDiscreteValue

            ImaOrgEdParam.Value = ImaOrgEd
            pvCollection.Clear()
            pvCollection.Add(ImaOrgEdParam)
            oRpt.DataDefinition.ParameterFields("ImaOrgEd").ApplyCurrentValues(pvCollection)

        End If

    End Sub
    ''' <summary>
    ''' Sets the price choice and the items flag for the brand stock report.
    ''' </summary>
    Public Sub BrandZal(ByVal Stavki As String, ByVal Cena As String)
        ' This is the same output guard as in the other methods; for any other output the two
        ' arguments are ignored.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim ZalStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim KojaCenaParam As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' Here Cena feeds KojaCena and Stavki feeds Stavki. This differs from BlanpopLst,
            ' where the price argument goes to the Stavki parameter.
            KojaCenaParam.Value = Cena
            pvCollection.Clear()
            pvCollection.Add(KojaCenaParam)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            ZalStavParam.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(ZalStavParam)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If
    End Sub
    ''' <summary>
    ''' Sets only the Stavki parameter.
    ''' </summary>
    Public Sub SamoStavki(ByVal Stavki As String)
        ' The single value is applied through the same shared pvCollection, which is emptied first
        ' so that nothing left from an earlier call reaches Stavki.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim ZalStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            ZalStavParam.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(ZalStavParam)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Passes the material document analysis options to the report. For every report kind except
    ''' Zbiren it also filters records on an amount range.
    ''' </summary>
    Public Sub AnalMatDok(ByVal Danok As String, ByVal Stavki As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal PrikPoPodg As String, ByVal PrikDatDosp As String, ByVal AMDStavr As String, ByVal GroupBy As String, ByVal sKakovRep As KakovReport, ByVal IznosOd As String, ByVal Iznosdo As String, ByVal PoToc200 As DaNe, ByVal SamoFisc As String, ByVal Podr As String, ByVal sFinRazl As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            ' There are ten discrete values here, one for each report parameter applied below. The
            ' amount range is not a parameter; it goes into the record selection at the end.
            Dim DaliSubParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ZalStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim OrgEdParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim BrNalParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPoPodgParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikDatDospParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim GroupByParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim SamoFiscParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PodrParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim FinRazlParam As New CrystalDecisions.Shared.ParameterDiscreteValue


            ' Danok feeds the parameter named danok, and Stavki below feeds DaliSub. These names
            ' differ from the SoDanok and SoStavki used by ZalDat, so the two methods need reports
            ' with different parameter sets.
            DaliSubParam.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(DaliSubParam)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)

            ZalStavParam.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(ZalStavParam)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            OrgEdParam.Value = OrgEd
            pvCollection.Clear()
            pvCollection.Add(OrgEdParam)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            BrNalParam.Value = BrNal
            pvCollection.Clear()
            pvCollection.Add(BrNalParam)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            PrikPoPodgParam.Value = PrikPoPodg
            pvCollection.Clear()
            pvCollection.Add(PrikPoPodgParam)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)


            PrikDatDospParam.Value = PrikDatDosp
            pvCollection.Clear()
            pvCollection.Add(PrikDatDospParam)
            oRpt.DataDefinition.ParameterFields("PrikDatDosp").ApplyCurrentValues(pvCollection)

            GroupByParam.Value = GroupBy
            pvCollection.Clear()
            pvCollection.Add(GroupByParam)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)

            SamoFiscParam.Value = SamoFisc
            pvCollection.Clear()
            pvCollection.Add(SamoFiscParam)
            oRpt.DataDefinition.ParameterFields("SamoFisc").ApplyCurrentValues(pvCollection)


            ' Podr feeds a parameter named Podr, which is separate from the Podred parameter set
            ' by ZalDat.
            PodrParam.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(PodrParam)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)


            ' sFinRazl feeds the report parameter named PrikFinRazl.
            FinRazlParam.Value = sFinRazl
            pvCollection.Clear()
            pvCollection.Add(FinRazlParam)
            oRpt.DataDefinition.ParameterFields("PrikFinRazl").ApplyCurrentValues(pvCollection)


            ' The Zbiren report gets no record selection, so IznosOd and Iznosdo have no effect on
            ' it.
            If sKakovRep <> KakovReport.Zbiren Then
                ' FinSelectFla starts empty, so FormSelectFla never adds a leading " and " here.
                ' The result holds only the amount comparison, or is empty.
                Dim FinSelectFla As String = ""
                ' The field names are passed with their braces in Crystal formula syntax.
                ' FormSelectFla pastes them into the formula exactly as given.
                Dim ImeKupDolzi As String = "{@KupDolzi}"
                Dim ImePoDokCena As String = "{@PoDokCena}"

                ' With PoToc200 set to Da, the amount range tests {@KupDolzi}. Otherwise it tests
                ' {@PoDokCena}.
                If PoToc200 = DaNe.Da Then

                    ' Example: IznosOd "100" and Iznosdo "" give "{@KupDolzi}>= 100", with a space
                    ' after the operator in this one-sided case.
                    FinSelectFla = FormSelectFla(FinSelectFla, IznosOd, Iznosdo, ImeKupDolzi)
                Else

                    ' Example: IznosOd "100" and Iznosdo "500" give "{@PoDokCena}>=100 and
                    ' {@PoDokCena}<=500".
                    FinSelectFla = FormSelectFla(FinSelectFla, IznosOd, Iznosdo, ImePoDokCena)
                End If

                ' When both bounds are empty this assigns an empty formula, which replaces any
                ' record selection the report already had.
                oRpt.DataDefinition.RecordSelectionFormula = FinSelectFla
            End If
        End If
    End Sub
    ''' <summary>
    ''' FormSelectFla appends an amount-range test on the field ImePole to the formula Fla and
    ''' returns the combined text. It changes no state, so its output takes effect only when a
    ''' caller assigns it to a selection formula. The bounds are inserted as raw text, so they must
    ''' be numeric literals in Crystal syntax.
    ''' </summary>
    Private Function FormSelectFla(ByVal Fla As String, ByVal IznOd As String, ByVal IznDo As String, ByVal ImePole As String) As String

        ' Izn is 1 only when both bounds are empty, and then the function returns Fla unchanged.
        ' With Fla "" the caller gets "" back.
        Dim Izn As Integer
        If IznOd = "" And IznDo = "" Then
            Izn = 1
        Else
            Izn = 0
        End If
        If Izn <> 0 Then
            FormSelectFla = Fla
            Exit Function
        End If

        ' FinSelectFla has no initial value. When Fla is empty it stays Nothing until the
        ' concatenation below, where VB's & operator treats Nothing as an empty string, so the
        ' result then starts with ImePole.
        Dim FinSelectFla As String
        If Fla <> "" Then
            ' Example: Fla "{@A}=1", IznOd "5", IznDo "" and ImePole "{@X}" return "{@A}=1 and
            ' {@X}>= 5".
            FinSelectFla = Fla & " and "
        End If
        If IznOd = "" And IznDo = "" Then

        ElseIf IznOd = "" And IznDo <> "" Then
            ' With only an upper bound, IznOd "" and IznDo "500" give ImePole followed by "<=
            ' 500", a range that is open below.
            FinSelectFla = FinSelectFla & ImePole & "<= " & IznDo
        ElseIf IznOd <> "" And IznDo = "" Then
            FinSelectFla = FinSelectFla & ImePole & ">= " & IznOd
        Else
            ' The order of the bounds is not checked. IznOd "500" with IznDo "100" builds a
            ' formula that no value can satisfy, so every record is filtered out.
            FinSelectFla = FinSelectFla & ImePole & ">=" & IznOd & " and " & ImePole & "<=" & IznDo
        End If

        Return FinSelectFla

    End Function

    ''' <summary>
    ''' Passes the order analysis options to the report. PodrPoReg is used only when KojRep is
    ''' PoArtikl.
    ''' </summary>
    Public Sub AnalNaracki(ByVal Danok As String, ByVal Stavki As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal PrikPoPodg As String, ByVal PrikKolic As String, ByVal PrikZbPoArt As String, ByVal KojRep As KakovReport, ByVal PodrPoReg As DaNe, ByVal PoEdMera As String)
        ' This is the same output guard as the other methods; for any other output none of the ten
        ' arguments reaches the report.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            ' There are nine discrete values here. PodrPoRegParam is applied only in the PoArtikl
            ' branch at the end, so for other report kinds that parameter keeps whatever value the
            ' report already holds.
            Dim DaliSubParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ZalStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim OrgEdParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim BrNalParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PodrPoRegParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPoPodgParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikKolicParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikZbPoArtParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PoEdMeraParam As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' As in AnalMatDok, Danok goes to danok and Stavki goes to DaliSub.
            DaliSubParam.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(DaliSubParam)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)

            ZalStavParam.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(ZalStavParam)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            OrgEdParam.Value = OrgEd
            pvCollection.Clear()
            pvCollection.Add(OrgEdParam)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            BrNalParam.Value = BrNal
            pvCollection.Clear()
            pvCollection.Add(BrNalParam)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)


            PrikPoPodgParam.Value = PrikPoPodg
            pvCollection.Clear()
            pvCollection.Add(PrikPoPodgParam)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)

            PrikKolicParam.Value = PrikKolic
            pvCollection.Clear()
            pvCollection.Add(PrikKolicParam)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)

            PrikZbPoArtParam.Value = PrikZbPoArt
            pvCollection.Clear()
            pvCollection.Add(PrikZbPoArtParam)
            oRpt.DataDefinition.ParameterFields("PrikZbPoArt").ApplyCurrentValues(pvCollection)

            ' PoEdMera feeds the report parameter named PrikPoEdMera.
            PoEdMeraParam.Value = PoEdMera
            pvCollection.Clear()
            pvCollection.Add(PoEdMeraParam)
            ' This is the same parameter name that ZalDat and ZalDveBazi fill from their
            ' PrikPoEdMera argument.
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            ' PodrPoReg is set only for the PoArtikl report: "R" when PodrPoReg is Da, "O"
            ' otherwise. Other report kinds never give it a value here.
            If KojRep = KakovReport.PoArtikl Then
                ' Both branches apply the same parameter and differ only in the value, "R" or "O".
                ' Any DaNe value other than Da produces "O".
                If PodrPoReg = DaNe.Da Then
                    PodrPoRegParam.Value = "R"
                    pvCollection.Clear()
                    pvCollection.Add(PodrPoRegParam)
                    oRpt.DataDefinition.ParameterFields("PodrPoReg").ApplyCurrentValues(pvCollection)
                Else
                    PodrPoRegParam.Value = "O"
                    pvCollection.Clear()
                    pvCollection.Add(PodrPoRegParam)
                    oRpt.DataDefinition.ParameterFields("PodrPoReg").ApplyCurrentValues(pvCollection)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passes the options for this material document analysis, including whether the subreport is
    ''' shown.
    ''' </summary>
    Public Sub AAnalMatDok(ByVal Danok As String, ByVal Stavki As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal PrikPoPodg As String, ByVal PrikSubRep As String)
        ' This is the same output guard as the other methods. No selection formula is set here, so
        ' any record or group selection already in the report stays in force.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim DaliSubParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ZalStavParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim OrgEdParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim BrNalParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikPoPodgParam As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim PrikSubRepParam As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' The first five parameters have the same names and order as in AnalMatDok and
            ' AnalNaracki: danok, DaliSub, OrgEd, BrNal and PrikPoPodg.
            DaliSubParam.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(DaliSubParam)
            oRpt.DataDefinition.ParameterFields("danok").ApplyCurrentValues(pvCollection)


            ZalStavParam.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(ZalStavParam)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            OrgEdParam.Value = OrgEd
            pvCollection.Clear()
            pvCollection.Add(OrgEdParam)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            BrNalParam.Value = BrNal
            pvCollection.Clear()
            pvCollection.Add(BrNalParam)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            PrikPoPodgParam.Value = PrikPoPodg
            pvCollection.Clear()
            pvCollection.Add(PrikPoPodgParam)
            oRpt.DataDefinition.ParameterFields("PrikPoPodg").ApplyCurrentValues(pvCollection)

            ' PrikSubRep is applied last and is the only parameter here that AnalMatDok does not
            ' also set.
            PrikSubRepParam.Value = PrikSubRep
            pvCollection.Clear()
            pvCollection.Add(PrikSubRepParam)
            oRpt.DataDefinition.ParameterFields("PrikSubRep").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
