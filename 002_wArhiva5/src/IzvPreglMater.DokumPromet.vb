Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Sets the document-detail report's options. All arguments go to the report as strings under
    ''' their own names, except Podr, which goes to the "Podr" parameter.
    ''' </summary>
    Public Sub DetMatDok(ByVal OrgEd As String, ByVal BrNal As String, ByVal SoRabat As String, _
         ByVal SoStavki As String, ByVal SoNabVred As String, ByVal SoMagVred As String, ByVal CeniSoDanok As String, _
         ByVal Podr As String)

        ' Options are applied only for these output kinds (printed, exported or spreadsheet). For
        ' any other sOutput value the report keeps its own parameter values.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' Each parameter gets its own ParameterDiscreteValue, and the shared pvCollection is
            ' cleared before each Add. This way ApplyCurrentValues receives exactly one value.
            ' Without the Clear, the parameter would get every value added since the collection
            ' was last emptied, including values left by an earlier method on this class.
            ' Parameter names must match the report's own parameter names.
            Dim crParameterDiscreteValueOrgEd As New ParameterDiscreteValue
            crParameterDiscreteValueOrgEd.Value = OrgEd
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueOrgEd)
            ' OrgEd is passed as the String received, with no trimming or conversion. The report's
            ' OrgEd parameter therefore gets exactly the caller's text, even when it is empty.
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            ' Each option goes into a separate object and is applied at once. The parameters in
            ' this method are independent, so the order in which they are applied has no effect on
            ' the result.
            Dim crParameterDiscreteValueBrNal As New ParameterDiscreteValue
            crParameterDiscreteValueBrNal.Value = BrNal
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueBrNal)
            ' BrNal is applied to the report parameter of the same name, and its value is not
            ' checked here.
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            Dim crParameterDiscreteValueSoRabat As New ParameterDiscreteValue
            crParameterDiscreteValueSoRabat.Value = SoRabat
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoRabat)
            oRpt.DataDefinition.ParameterFields("SoRabat").ApplyCurrentValues(pvCollection)

            ' SoStavki is also the only option set by OrcPoDok. Reports laid out for either method
            ' therefore read the same parameter name.
            Dim crParameterDiscreteValueSoStavki As New ParameterDiscreteValue
            crParameterDiscreteValueSoStavki.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            Dim crParameterDiscreteValueSoNabVred As New ParameterDiscreteValue
            crParameterDiscreteValueSoNabVred.Value = SoNabVred
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoNabVred)
            oRpt.DataDefinition.ParameterFields("SoNabVred").ApplyCurrentValues(pvCollection)

            Dim crParameterDiscreteValueSoMagVred As New ParameterDiscreteValue
            crParameterDiscreteValueSoMagVred.Value = SoMagVred
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoMagVred)
            oRpt.DataDefinition.ParameterFields("SoMagVred").ApplyCurrentValues(pvCollection)

            ' CeniSoDanok is passed through unchanged. Any meaning it carries is read inside the
            ' report, not here.
            Dim crParameterDiscreteValueCeniSoDanok As New ParameterDiscreteValue
            crParameterDiscreteValueCeniSoDanok.Value = CeniSoDanok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueCeniSoDanok)
            oRpt.DataDefinition.ParameterFields("CeniSoDanok").ApplyCurrentValues(pvCollection)

            ' Podr is applied last and under the same name as the argument. PromArt2 writes its
            ' Podred argument to this same "Podr" parameter name.
            Dim crParameterDiscreteValuePodr As New ParameterDiscreteValue
            crParameterDiscreteValuePodr.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Only the SoStavki option applies to this report.
    ''' </summary>
    Public Sub OrcPoDok(ByVal SoStavki As String)

        ' The gate is the same four output kinds as the other methods. For any other sOutput this
        ' method does nothing, and the report keeps its saved SoStavki value.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValueSoStavki As New ParameterDiscreteValue
            crParameterDiscreteValueSoStavki.Value = SoStavki
            ' pvCollection is shared class state. This Clear is what keeps values added by a
            ' previous report method out of SoStavki.
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the stock-list options and, outside cross-tab mode, limits the item groups to a
    ''' total-quantity range. KolicOd and KolicDo are number text spliced into a formula, so they
    ''' must be literals the Crystal formula language accepts.
    ''' </summary>
    Public Sub GrOrgEd(ByVal sSoDanok As String, ByVal Stavki As String, ByVal KojaCena As String, ByVal PrikUL As String, ByVal Podreduvanje As String, _
    ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sPrikVredn As String, ByVal DecVoKolic As Integer, _
    ByVal PrikPoEdMera As String, ByVal sPrikLok As String, ByVal PrikImeArt2 As String, ByVal KolicOd As String, _
    ByVal KolicDo As String, ByVal DalieSoDanok As String, _
    ByVal VoCrossTab As DaNe, ByVal PrikAltSifra As String)

        ' Nothing below runs for other sOutput values, and that includes the group selection
        ' formula. A filtered range only takes effect for these output kinds.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' Fourteen value objects are created up front, one per parameter. Thirteen carry
            ' strings, and DecVoKolic carries an Integer.
            Dim crParameterDiscreteValueSoDanok As New ParameterDiscreteValue
            Dim crParameterDiscreteValueStavki As New ParameterDiscreteValue
            Dim crParameterDiscreteValueKojaCena As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePodreduvanje As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikUL As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikPakuv As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikTezina As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikVredn As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikLok As New ParameterDiscreteValue
            Dim crParameterDiscreteValueDecVoKolic As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikPoEdMera As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikImeArt2 As New ParameterDiscreteValue
            Dim crParameterDiscreteValueDalieSoDanok As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikAltSifra As New ParameterDiscreteValue

            ' An empty bound is replaced by a very wide literal so the formula below always has
            ' both comparisons. For example, KolicOd "" and KolicDo "50" give "Sum ({@Kolic},
            ' {@Podreduvanje})>=-9999999999999999999.99 and Sum ({@Kolic}, {@Podreduvanje})<=50".
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            ' KolicOd and KolicDo are ByVal, so these replacements change only the local copies
            ' and not the caller's variables. Only an exactly empty string is replaced. A bound of
            ' a single space is not empty, so it is spliced into the formula as it stands.
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"

            ' sSoDanok goes to "SoDanok", while the separate DalieSoDanok argument goes to its own
            ' parameter further down. Swapping the two arguments would swap these two report
            ' options.
            crParameterDiscreteValueSoDanok.Value = sSoDanok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueStavki.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueKojaCena.Value = KojaCena
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueKojaCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikUL.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikUL)
            ' The report parameter is spelled "PrikUl".
            oRpt.DataDefinition.ParameterFields("PrikUl").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePodreduvanje.Value = Podreduvanje
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePodreduvanje)
            ' The report parameter for Podreduvanje is named "Podred".
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            ' The next several options (packaging, weight, value, location) are plain string
            ' parameters. Each is applied as received, with no defaults filled in here.
            crParameterDiscreteValuePrikPakuv.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikTezina.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikVredn.Value = sPrikVredn
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikLok.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikImeArt2.Value = PrikImeArt2
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' DalieSoDanok is independent of the SoDanok parameter set above. Both are applied,
            ' and the report decides how they combine.
            crParameterDiscreteValueDalieSoDanok.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueDalieSoDanok)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)

            ' PrikAltSifra is the last string parameter before the collection is cleared for the
            ' numeric value.
            crParameterDiscreteValuePrikAltSifra.Value = PrikAltSifra
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikAltSifra)

            oRpt.DataDefinition.ParameterFields("PrikAltSifra").ApplyCurrentValues(pvCollection)

            ' Clearing here means DecVoKolic gets only the integer added below, not the string
            ' values added above.
            pvCollection.Clear()

            ' DecVoKolic is passed as an Integer, so the report's parameter must be numeric.
            crParameterDiscreteValueDecVoKolic.Value = DecVoKolic
            ' DecVoKolic is applied as an Integer. For example, 2 is sent as the number 2, not as
            ' the text "2".
            pvCollection.Add(crParameterDiscreteValueDecVoKolic)
            oRpt.DataDefinition.ParameterFields("DecVoKolic").ApplyCurrentValues(pvCollection)

            ' The quantity range only applies when VoCrossTab is Ne. Otherwise the group selection
            ' formula already in the report is left unchanged.
            If VoCrossTab = DaNe.Ne Then
                ' sFormula is built only when VoCrossTab is Ne. It is a Crystal formula string,
                ' not code run here.
                Dim sFormula As String = ""
                ' The sum runs per {@Podreduvanje} group, so whole groups are kept or dropped by
                ' their total quantity, not single rows.
                sFormula = "Sum ({@Kolic}, {@Podreduvanje})" & ">=" & KolicOd & " and " & _
                    "Sum ({@Kolic}, {@Podreduvanje})" & "<=" & KolicDo
                ' Assigning GroupSelectionFormula replaces any group selection formula saved in
                ' the report rather than adding to it. The formula uses {@Kolic} and a Sum over
                ' the {@Podreduvanje} group, so the report must define both formulas and group on
                ' Podreduvanje. For example, KolicOd "10" and KolicDo "" give "Sum ({@Kolic},
                ' {@Podreduvanje})>=10 and Sum ({@Kolic},
                ' {@Podreduvanje})<=9999999999999999999.99". That keeps only groups whose total
                ' quantity is at least 10.
                oRpt.DataDefinition.GroupSelectionFormula = sFormula
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the stock-list options without the tax flag or the quantity range, and adds PrikGrPodg
    ''' and KojaNarac.
    ''' </summary>
    Public Sub ZalihaMMO(ByVal Stavki As String, ByVal KojaCena As String, ByVal PrikUL As String, ByVal Podreduvanje As String, _
         ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sPrikVredn As String, ByVal DecVoKolic As Integer, _
         ByVal PrikPoEdMera As String, ByVal sPrikLok As String, ByVal PrikImeArt2 As String, _
         ByVal PrikGrPodg As String, ByVal KojaNarac As String)

        ' Same output-kind gate as GrOrgEd. Other sOutput values leave every parameter of the
        ' report as saved.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' Thirteen value objects are created: twelve for strings and one for the Integer
            ' DecVoKolic. There is no tax parameter and no quantity bounds, so this method never
            ' touches the group selection formula.
            Dim crParameterDiscreteValueStavki As New ParameterDiscreteValue
            Dim crParameterDiscreteValueKojaCena As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePodreduvanje As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikUL As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikPakuv As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikTezina As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikVredn As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikLok As New ParameterDiscreteValue
            Dim crParameterDiscreteValueDecVoKolic As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikPoEdMera As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikImeArt2 As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikGrPodg As New ParameterDiscreteValue
            Dim crParameterDiscreteValueKojaNarac As New ParameterDiscreteValue

            crParameterDiscreteValueStavki.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueKojaCena.Value = KojaCena
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueKojaCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikUL.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikUL)
            ' The parameter names shared with GrOrgEd ("PrikUl", "Podred") are spelled the same
            ' way here. A report can therefore use the same parameter for either method.
            oRpt.DataDefinition.ParameterFields("PrikUl").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePodreduvanje.Value = Podreduvanje
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePodreduvanje)
            ' Podreduvanje is applied as a parameter only. Unlike DevFakt, Kalk, PromArt and
            ' Odjava, this method does not change any sort field.
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikPakuv.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikTezina.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikVredn.Value = sPrikVredn
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikLok.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikImeArt2.Value = PrikImeArt2
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)

            ' PrikGrPodg and KojaNarac are set only by this stock-list method. GrOrgEd sets
            ' neither of them.
            crParameterDiscreteValuePrikGrPodg.Value = PrikGrPodg
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikGrPodg)
            oRpt.DataDefinition.ParameterFields("PrikGrPodg").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueKojaNarac.Value = KojaNarac
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueKojaNarac)
            oRpt.DataDefinition.ParameterFields("KojaNarac").ApplyCurrentValues(pvCollection)

            ' As in GrOrgEd, the collection is emptied so DecVoKolic receives only its own integer
            ' value.
            pvCollection.Clear()

            ' DecVoKolic is applied last, after the Clear above, so its parameter receives a
            ' single Integer value.
            crParameterDiscreteValueDecVoKolic.Value = DecVoKolic
            pvCollection.Add(crParameterDiscreteValueDecVoKolic)
            oRpt.DataDefinition.ParameterFields("DecVoKolic").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets the price-difference report options. Danok is written to the "SoDanok" parameter.
    ''' </summary>
    Public Sub IzvRazlCeni(ByVal Danok As String, ByVal SoKolicina As String, ByVal IstiDatum As String)
        ' The output-kind gate is repeated here. The three options are applied only for E, P, G or
        ' XLS.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValueDanok As New ParameterDiscreteValue
            Dim crParameterDiscreteValueSoKolicina As New ParameterDiscreteValue
            Dim crParameterDiscreteValueIstiDatum As New ParameterDiscreteValue

            ' The argument Danok goes to the report parameter "SoDanok", the name GrOrgEd also
            ' uses for its tax option.
            crParameterDiscreteValueDanok.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueDanok)
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueSoKolicina.Value = SoKolicina
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoKolicina)
            oRpt.DataDefinition.ParameterFields("SoKolicina").ApplyCurrentValues(pvCollection)

            ' IstiDatum is passed as text, and no date parsing happens in this method.
            crParameterDiscreteValueIstiDatum.Value = IstiDatum
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueIstiDatum)
            oRpt.DataDefinition.ParameterFields("IstiDatum").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the item-movement options. Podred is not sent as a parameter; it only chooses the sort
    ''' order.
    ''' </summary>
    Public Sub PromArt(ByVal Podred As String, ByVal SoStavki As String, ByVal SoPodzbirovi As String, _
          ByVal sSamoDecProm As String, ByVal sPrikCena As String)
        ' Podred is read only inside this block. For other output kinds neither the parameters nor
        ' the sort are changed.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValueSoStavki As New ParameterDiscreteValue
            Dim crParameterDiscreteValueSoPodzbirovi As New ParameterDiscreteValue
            Dim crParameterDiscreteValueSamoDecProm As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikCena As New ParameterDiscreteValue

            ' Four string options are applied, each through its own object and a cleared
            ' collection.
            crParameterDiscreteValueSoStavki.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueSoPodzbirovi.Value = SoPodzbirovi
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoPodzbirovi)
            oRpt.DataDefinition.ParameterFields("SoPodzbirovi").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueSamoDecProm.Value = sSamoDecProm
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSamoDecProm)
            oRpt.DataDefinition.ParameterFields("SamoDecProm").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikCena.Value = sPrikCena
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikCena)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)


            ' "I" replaces the field of the report's first sort with ImeArt from its first table.
            ' This needs the report to already have at least one sort field and ImeArt in that
            ' table. Any other value keeps the report's own sort.
            If Podred = "I" Then
                Dim crField As FieldDefinition
                ' Tables(0) is the first table of the report's database, and "ImeArt" is looked up
                ' by name in it. If the report lacks that table or column, the lookup fails before
                ' the sort is changed.
                crField = oRpt.Database.Tables(0).Fields("ImeArt")
                ' Only the field of the first sort is replaced. Unlike DevFakt and Kalk, no
                ' SortDirection is set, so the direction already saved for that sort field stays
                ' in effect.
                oRpt.DataDefinition.SortFields(0).Field = crField
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the options of the second item-movement report. Podred is sent here as the "Podr"
    ''' parameter, not used for sorting.
    ''' </summary>
    Public Sub PromArt2(ByVal PrikVoIzv As String, ByVal sPrikGrPodg As String, ByVal Podred As String)
        ' None of these three values is validated. Each is applied as given for the gated output
        ' kinds.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValuePrikVoIzv As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePrikGrPodg As New ParameterDiscreteValue
            Dim crParameterDiscreteValuePodred As New ParameterDiscreteValue

            crParameterDiscreteValuePrikVoIzv.Value = PrikVoIzv
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikVoIzv)
            oRpt.DataDefinition.ParameterFields("PrikVoIzv").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuePrikGrPodg.Value = sPrikGrPodg
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePrikGrPodg)
            oRpt.DataDefinition.ParameterFields("PrikGrPodg").ApplyCurrentValues(pvCollection)

            ' Podred is applied to "Podr", the same parameter name DetMatDok fills from its Podr
            ' argument. Here it only becomes a report parameter and is never used to choose a sort
            ' field.
            crParameterDiscreteValuePodred.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuePodred)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the write-off report options. Podred only chooses the sort order and is not sent as a
    ''' parameter.
    ''' </summary>
    Public Sub Odjava(ByVal Podred As String, ByVal SoVredSaldo As String, ByVal SoStavki As String, ByVal sOpis1 As String, ByVal sOpis2 As String, ByVal sPoOrgEd As String, ByVal sPrikVredVlez As String)
        ' The six text options are applied only for the gated output kinds. Podred is used further
        ' down to pick the sort.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValueSoVredSaldo As New ParameterDiscreteValue
            Dim crParameterDiscreteValueSoStavki As New ParameterDiscreteValue
            Dim crParameterDiscreteValuesOpis1 As New ParameterDiscreteValue
            Dim crParameterDiscreteValuesOpis2 As New ParameterDiscreteValue
            Dim crParameterDiscreteValuesPoOrgEd As New ParameterDiscreteValue
            Dim crParameterDiscreteValuesPrikVredVlez As New ParameterDiscreteValue

            ' The order of application here (SoVredSaldo, PoOrgEd, SoStavki, Opis1, Opis2,
            ' PrikVlez) differs from the argument order. Each goes to its own named parameter, so
            ' the order does not change the result.
            crParameterDiscreteValueSoVredSaldo.Value = SoVredSaldo
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoVredSaldo)
            oRpt.DataDefinition.ParameterFields("SoVredSaldo").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuesPoOrgEd.Value = sPoOrgEd
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuesPoOrgEd)
            oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValueSoStavki.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueSoStavki)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            ' sOpis1 and sOpis2 go to "Opis1" and "Opis2", without the leading "s" of the argument
            ' names.
            crParameterDiscreteValuesOpis1.Value = sOpis1
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuesOpis1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            crParameterDiscreteValuesOpis2.Value = sOpis2
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuesOpis2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

            ' sPrikVredVlez is written to the report parameter named "PrikVlez".
            crParameterDiscreteValuesPrikVredVlez.Value = sPrikVredVlez
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValuesPrikVredVlez)
            oRpt.DataDefinition.ParameterFields("PrikVlez").ApplyCurrentValues(pvCollection)

            ' Same sort switch as in PromArt: "I" sorts by ImeArt through the first sort field,
            ' and other values keep the report's sort.
            If Podred = "I" Then
                Dim crField As FieldDefinition
                crField = oRpt.Database.Tables(0).Fields("ImeArt")
                ' As in PromArt, only the first sort's field is replaced and its direction is left
                ' as the report has it. Values other than "I" leave the sort untouched.
                oRpt.DataDefinition.SortFields(0).Field = crField
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the retail price check options, NaGolemo and the percentage value sProcRazl, both
    ''' passed as strings.
    ''' </summary>
    Public Sub PreglORC(ByVal NaGolemo As String, ByVal sProcRazl As String)
        ' Both options are applied only for E, P, G or XLS output. Other sOutput values change
        ' nothing.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim crParameterDiscreteValueNaGolemo As New ParameterDiscreteValue
            Dim crParameterDiscreteValueProcRazl As New ParameterDiscreteValue

            crParameterDiscreteValueNaGolemo.Value = NaGolemo
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueNaGolemo)
            oRpt.DataDefinition.ParameterFields("NaGolemo").ApplyCurrentValues(pvCollection)

            ' sProcRazl is passed as a string, not a number. If the report's ProcRazl parameter is
            ' numeric, the value is not converted here.
            crParameterDiscreteValueProcRazl.Value = sProcRazl
            pvCollection.Clear()
            pvCollection.Add(crParameterDiscreteValueProcRazl)
            oRpt.DataDefinition.ParameterFields("ProcRazl").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
