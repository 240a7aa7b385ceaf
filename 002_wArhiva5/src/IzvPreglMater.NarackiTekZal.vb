' Fills a loaded Crystal Reports document, held in the shared field oRpt, with parameter values,
' formula text, sort fields, a record filter and a merged data table for several report layouts.
' Each parameter goes through the same steps: clear the shared pvCollection, add one
' ParameterDiscreteValue, and apply the collection to a named parameter field of oRpt. Naracka,
' NarPList, PromTar, CenovnikAvto and TekZal do this only when sOutput is "E", "P", "G" or "XLS",
' and otherwise leave the report untouched. FormirajTabela has no such check. It rebuilds report
' data from the two tables in the shared dataset dsTek that its caller names. oRpt must already
' hold the matching report before any of these is called, because every parameter, formula and
' sort field is looked up by name or index on it.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Fills an order-style report: about thirty parameters, the two free-text formulas, and the
    ''' first sort field chosen by Podred. When KojObrazec is Odobrenie, the formulas and the sort
    ''' choice are skipped and only the parameters are applied.
    ''' </summary>
    Public Sub Naracka(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, ByVal sTar As String, ByVal Podred As String, ByVal Kasa As Decimal, ByVal DaliIspr As String, ByVal KojObrazec As TipObrazec, ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, ByVal Tekst2 As String, ByVal Tekst3 As String, ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal KasaPoDDV As Decimal, ByVal sIznosSoBukvi As String, ByVal Patnik As String, ByVal Tekst7 As String, ByVal Opis3 As String, ByVal Opis4 As String, ByVal PrikPodg As String, ByVal TekstPred As String, ByVal Razdrobi As String, ByVal PrikBarKod As String)
        ' The same four-value check opens every parameter-setting method here; any other sOutput
        ' value makes the method return without changes.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' A fresh discrete value object is created for each parameter and used once, so no
            ' parameter shares a value object with another.
            Dim pvBrDok As New ParameterDiscreteValue
            Dim pvToc200 As New ParameterDiscreteValue
            Dim pvMarza As New ParameterDiscreteValue
            Dim pvTar As New ParameterDiscreteValue
            Dim pvPatnik As New ParameterDiscreteValue
            Dim pvKasa1 As New ParameterDiscreteValue
            Dim pvKasa2 As New ParameterDiscreteValue
            Dim pvOpis3 As New ParameterDiscreteValue
            Dim pvOpis4 As New ParameterDiscreteValue
            Dim pvPrikPodg As New ParameterDiscreteValue
            Dim pvPrikBarKod As New ParameterDiscreteValue
            Dim pvRazdrobi As New ParameterDiscreteValue
            pvBrDok.Value = BrojDok
            ' ApplyCurrentValues applies everything in the collection, so without this Clear the
            ' previous value would also be handed to the next parameter.
            pvCollection.Clear()
            pvCollection.Add(pvBrDok)
            ' The report-side names differ from the argument names: BrojDok goes to "OrgEd",
            ' sMarza to "BrNal", sTar to "TAR1" and later Mesto to "SMesto".
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            pvMarza.Value = sMarza
            pvCollection.Clear()
            pvCollection.Add(pvMarza)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            ' sTar goes to the report parameter "TAR1", not to a field named after the argument.
            pvTar.Value = sTar
            pvCollection.Clear()
            pvCollection.Add(pvTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            pvPatnik.Value = Patnik
            pvCollection.Clear()
            pvCollection.Add(pvPatnik)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            pvOpis3.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(pvOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            pvOpis4.Value = Opis4
            pvCollection.Clear()
            pvCollection.Add(pvOpis4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            pvPrikPodg.Value = PrikPodg
            pvCollection.Clear()
            pvCollection.Add(pvPrikPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            pvPrikBarKod.Value = PrikBarKod
            pvCollection.Clear()
            pvCollection.Add(pvPrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            Dim pvImePret As New ParameterDiscreteValue
            Dim pvAdresa As New ParameterDiscreteValue
            Dim pvMesto As New ParameterDiscreteValue
            Dim pvSmetka As New ParameterDiscreteValue
            Dim pvBanka As New ParameterDiscreteValue
            Dim pvDDVBroj As New ParameterDiscreteValue
            Dim pvTelefon As New ParameterDiscreteValue
            Dim pvEMail As New ParameterDiscreteValue
            Dim pvTekst2 As New ParameterDiscreteValue
            Dim pvTekst2a As New ParameterDiscreteValue
            Dim pvTekst3 As New ParameterDiscreteValue
            Dim pvTekst3a As New ParameterDiscreteValue
            Dim pvTekst4 As New ParameterDiscreteValue
            Dim pvTekst5 As New ParameterDiscreteValue
            Dim pvTekst6 As New ParameterDiscreteValue
            Dim pvTekst7 As New ParameterDiscreteValue
            Dim pvIznosSoBukvi As New ParameterDiscreteValue

            ' Tekst2 and Tekst3 are trimmed with the Trim method, so passing Nothing for either
            ' raises NullReferenceException here.
            Dim iLen2 As Integer, iLen3 As Integer, iHalf As Integer, iHalf2 As Integer
            iLen2 = Len(Tekst2.Trim)
            iLen3 = Len(Tekst3.Trim)
            Dim Tek2 As String = ""
            Dim Tek2a As String = ""
            Dim Tek3 As String = ""
            Dim Tek3a As String = ""
            ' A text longer than 250 characters after trimming is split into two parameters. For
            ' example, a length of 301 gives Math.Round(150.5), which rounds half to even and
            ' yields 150: Tek2 gets characters 1 to 150 and Tek2a gets characters 151 to 301. A
            ' length of 251 gives 126 and 125.
            If iLen2 > 250 Then
                iHalf = Konv.ObjVoInt(Math.Round(iLen2 / 2))
                Tek2 = Mid(Tekst2.Trim, 1, iHalf)
                Tek2a = Mid(Tekst2.Trim, iHalf + 1, iLen2 - iHalf)
            Else
                ' At 250 characters or fewer the original, untrimmed text is passed, and the
                ' second part is an empty string.
                Tek2 = Tekst2
                Tek2a = ""
            End If
            ' The same split as Tekst2. For example, a length of 253 rounds 126.5 to 126, giving
            ' 126 characters in Tek3 and 127 in Tek3a.
            If iLen3 > 250 Then
                iHalf2 = Konv.ObjVoInt(Math.Round(iLen3 / 2))
                Tek3 = Mid(Tekst3.Trim, 1, iHalf2)
                Tek3a = Mid(Tekst3.Trim, iHalf2 + 1, iLen3 - iHalf2)
            Else
                Tek3 = Tekst3
                Tek3a = ""
            End If

            ' For Odobrenie the SlobodenTekst and TekstPred formulas keep whatever text the report
            ' already has.
            If KojObrazec <> TipObrazec.Odobrenie Then
                Dim FormulaDefinitions As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
                FormulaDefinitions = oRpt.DataDefinition.FormulaFields
                Dim form As FormulaFieldDefinition

                form = FormulaDefinitions.Item("SlobodenTekst")
                ' The formula's text is replaced outright by the output of UnvFunkcii.KreirajRTF,
                ' so any text designed into the report for this formula is lost.
                form.Text = UnvFunkcii.KreirajRTF(SlobTekst)

                form = FormulaDefinitions.Item("TekstPred")
                form.Text = UnvFunkcii.KreirajRTF(TekstPred)
            End If

            pvImePret.Value = ImePret
            pvCollection.Clear()
            pvCollection.Add(pvImePret)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            pvAdresa.Value = Adresa
            pvCollection.Clear()
            pvCollection.Add(pvAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            pvMesto.Value = Mesto
            pvCollection.Clear()
            pvCollection.Add(pvMesto)
            ' Mesto is applied to the report parameter "SMesto".
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            pvSmetka.Value = Smetka
            pvCollection.Clear()
            pvCollection.Add(pvSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            pvBanka.Value = Banka
            pvCollection.Clear()
            pvCollection.Add(pvBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            pvDDVBroj.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(pvDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            pvTelefon.Value = Telefon
            pvCollection.Clear()
            pvCollection.Add(pvTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            pvEMail.Value = EMail
            pvCollection.Clear()
            pvCollection.Add(pvEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' Tekst2 and Tekst3 receive the possibly split first parts, not the original
            ' arguments.
            pvTekst2.Value = Tek2
            pvCollection.Clear()
            pvCollection.Add(pvTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            ' Tekst2a is always applied, as an empty string when no split happened, so the report
            ' always receives a value for it.
            pvTekst2a.Value = Tek2a
            pvCollection.Clear()
            pvCollection.Add(pvTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            pvTekst3.Value = Tek3
            pvCollection.Clear()
            pvCollection.Add(pvTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            pvTekst3a.Value = Tek3a
            pvCollection.Clear()
            pvCollection.Add(pvTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            ' Tekst4 to Tekst7 are passed as given, with no trimming or length split.
            pvTekst4.Value = Tekst4
            pvCollection.Clear()
            pvCollection.Add(pvTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            pvTekst5.Value = Tekst5
            pvCollection.Clear()
            pvCollection.Add(pvTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            pvTekst6.Value = Tekst6
            pvCollection.Clear()
            pvCollection.Add(pvTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            pvTekst7.Value = Tekst7
            pvCollection.Clear()
            pvCollection.Add(pvTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            pvIznosSoBukvi.Value = sIznosSoBukvi
            pvCollection.Clear()
            pvCollection.Add(pvIznosSoBukvi)
            ' sIznosSoBukvi is handed over unchanged; this method does not check that it agrees
            ' with Kasa or KasaPoDDV.
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            ' Razdrobi is passed as a string like the other flags; any meaning it has is decided
            ' inside the report.
            pvRazdrobi.Value = Razdrobi
            pvCollection.Clear()
            pvCollection.Add(pvRazdrobi)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)

            ' The collection is cleared before the three Decimal parameters, so none of the
            ' string values reaches them.
            pvCollection.Clear()

            ' This value is added to the collection that was cleared just above, so Kasa receives
            ' only its own value.
            pvKasa1.Value = Kasa
            pvCollection.Add(pvKasa1)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            pvKasa2.Value = KasaPoDDV
            pvCollection.Clear()
            pvCollection.Add(pvKasa2)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            ' dToc200 is applied last among the numeric values, as the Decimal it was passed as.
            pvToc200.Value = dToc200
            pvCollection.Clear()
            pvCollection.Add(pvToc200)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)

            ' Podred "A" sorts by imeart, "S" by sifra_art and "K" by Kto, all ascending, in the
            ' report's first sort field. Any other value leaves that sort field as the report
            ' defines it. The chosen field is read from the table at index 1 of the report
            ' database.
            If KojObrazec <> TipObrazec.Odobrenie Then
                Dim pvField As FieldDefinition
                Select Case Podred
                    Case "A"
                        pvField = oRpt.Database.Tables.Item(1).Fields.Item("imeart")
                        ' This replaces only the field of the report's existing first sort entry,
                        ' so the report must define at least one sort field.
                        oRpt.DataDefinition.SortFields(0).Field = pvField
                        oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder

                    Case "S"
                        pvField = oRpt.Database.Tables.Item(1).Fields.Item("sifra_art")
                        oRpt.DataDefinition.SortFields(0).Field = pvField
                        oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder

                    Case "K"
                        pvField = oRpt.Database.Tables.Item(1).Fields.Item("Kto")
                        oRpt.DataDefinition.SortFields(0).Field = pvField
                        oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder

                End Select
            End If

        End If
    End Sub

    ''' <summary>
    ''' The collection is cleared before each parameter, so each gets only its own value.
    ''' </summary>
    Public Sub NarPList(ByVal BrNar As String, ByVal SlobTekst As String, ByVal Kasa As Decimal, ByVal KasaPoDDv As Decimal)
        ' Only four parameters are set, and none of the formulas or sort fields used by Naracka.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pvSlobTek As New ParameterDiscreteValue
            Dim pvKasa1 As New ParameterDiscreteValue
            Dim pvKasa2 As New ParameterDiscreteValue
            Dim pvBrNar As New ParameterDiscreteValue
            pvSlobTek.Value = SlobTekst
            pvCollection.Clear()
            pvCollection.Add(pvSlobTek)
            oRpt.DataDefinition.ParameterFields("SlobTekst").ApplyCurrentValues(pvCollection)
            ' As in Naracka, the document number goes into the report parameter "OrgEd".
            pvBrNar.Value = BrNar
            pvCollection.Clear()
            pvCollection.Add(pvBrNar)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            pvKasa1.Value = Kasa
            pvCollection.Add(pvKasa1)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)
            pvKasa2.Value = KasaPoDDv
            pvCollection.Clear()
            pvCollection.Add(pvKasa2)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Builds a "Vellalin" table in dsTek by stacking rows from ImeTabela2 first and ImeTabela1
    ''' second. It then binds the whole dataset to the report. Adding the table a second time to the
    ''' same dsTek throws DuplicateNameException, because DataTableCollection rejects duplicate
    ''' names.
    ''' </summary>
    Public Sub FormirajTabela(ByVal ImeTabela1 As String, ByVal ImeTabela2 As String)
        ' dt serves only as the source of the name "Vellalin". Tables.Add(name) creates a separate
        ' empty table inside dsTek, and every later access goes through
        ' dsTek.Tables(dt.TableName).
        Dim dt As New DataTable("Vellalin")
        Dim dt2 As New DataTable
        Dim dt3 As New DataTable
        dsTek.Tables.Add(dt.TableName)
        ' The fourteen columns are all Decimal except PTar. Copied source values must convert to
        ' these types, or Rows.Add fails.
        With dsTek.Tables(dt.TableName).Columns
            .Add("Danok1", GetType(Decimal))
            .Add("Danok2", GetType(Decimal))
            .Add("PDanok1", GetType(Decimal))
            .Add("PDanok2", GetType(Decimal))
            .Add("PTar", GetType(String))
            .Add("POsn", GetType(Decimal))
            .Add("POsnPren", GetType(Decimal))
            .Add("MagIznos", GetType(Decimal))
            .Add("MagIznosDan", GetType(Decimal))
            .Add("NabIznos", GetType(Decimal))
            .Add("NabVr", GetType(Decimal))
            .Add("Rabat", GetType(Decimal))
            .Add("KrVred", GetType(Decimal))
            .Add("PocVred", GetType(Decimal))
        End With
        ' DataTableCollection returns Nothing for an unknown name, so both source tables must
        ' already exist in dsTek, or Copy raises NullReferenceException. Working on copies keeps
        ' the loops independent of the dataset being changed.
        dt2 = dsTek.Tables(ImeTabela1).Copy
        dt3 = dsTek.Tables(ImeTabela2).Copy

        Dim dr3 As DataRow, dr As DataRow
        ' Rows from ImeTabela2 come first and carry only POsn, PTar, KrVred and PocVred. All
        ' amount columns are zero, so report totals of those amounts are not affected by these
        ' rows.
        For Each dr3 In dt3.Rows
            dr = dsTek.Tables(dt.TableName).NewRow
            dr.Item("Danok1") = 0
            dr.Item("Danok2") = 0
            dr.Item("MagIznos") = 0
            dr.Item("MagIznosDan") = 0
            dr.Item("NabIznos") = 0
            dr.Item("NabVr") = 0
            dr.Item("PDanok1") = 0
            dr.Item("PDanok2") = 0
            ' The source table must have columns named POsn, PTar, KrVred and PocVred, or Item
            ' raises ArgumentException.
            dr.Item("POsn") = dr3.Item("POsn")
            dr.Item("POsnPren") = 0
            dr.Item("Rabat") = 0
            dr.Item("PTar") = dr3.Item("PTar")
            dr.Item("KrVred") = dr3.Item("KrVred")
            dr.Item("PocVred") = dr3.Item("PocVred")
            dsTek.Tables(dt.TableName).Rows.Add(dr)
        Next
        ' Rows from ImeTabela1 follow, carrying the tax and amount columns with KrVred and PocVred
        ' set to zero. For example, 2 rows in ImeTabela2 and 3 in ImeTabela1 give 5 Vellalin rows,
        ' and a sum of KrVred counts only the first 2.
        For Each dr3 In dt2.Rows
            dr = dsTek.Tables(dt.TableName).NewRow
            dr.Item("Danok1") = dr3.Item("Danok1")
            dr.Item("Danok2") = dr3.Item("Danok2")
            dr.Item("MagIznos") = dr3.Item("MagIznos")
            dr.Item("MagIznosDan") = dr3.Item("MagIznosDan")
            dr.Item("NabIznos") = dr3.Item("NabIznos")
            dr.Item("NabVr") = dr3.Item("NabVr")
            dr.Item("PDanok1") = dr3.Item("PDanok1")
            dr.Item("PDanok2") = dr3.Item("PDanok2")
            dr.Item("POsn") = dr3.Item("POsn")
            dr.Item("POsnPren") = dr3.Item("POsnPren")
            dr.Item("Rabat") = dr3.Item("Rabat")
            dr.Item("PTar") = dr3.Item("PTar")
            dr.Item("KrVred") = 0
            dr.Item("PocVred") = 0
            dsTek.Tables(dt.TableName).Rows.Add(dr)
        Next
        ' The whole dataset is bound, not just Vellalin, so the source tables stay available to
        ' the report as well.
        oRpt.SetDataSource(dsTek)
    End Sub

    ''' <summary>
    ''' All three values are strings, each applied alone through the cleared shared collection.
    ''' </summary>
    Public Sub PromTar(ByVal Danok As String, ByVal Razliki As String, ByVal PrikPod1 As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pvDanok1 As New ParameterDiscreteValue
            Dim pvRazliki As New ParameterDiscreteValue
            Dim pvPrikPod As New ParameterDiscreteValue
            pvDanok1.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(pvDanok1)
            ' Danok is applied to "SoDanok", the same report parameter name TekZal uses for it.
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)
            pvRazliki.Value = Razliki
            pvCollection.Clear()
            pvCollection.Add(pvRazliki)
            oRpt.DataDefinition.ParameterFields("SoRazliki").ApplyCurrentValues(pvCollection)
            pvPrikPod.Value = PrikPod1
            pvCollection.Clear()
            pvCollection.Add(pvPrikPod)
            oRpt.DataDefinition.ParameterFields("PrikPod1").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' The four string parameters are applied in this order, each alone through the cleared shared
    ''' collection.
    ''' </summary>
    Public Sub CenovnikAvto(ByVal Danok As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal sGrpBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pvDanok1 As New ParameterDiscreteValue
            Dim pvDanok2 As New ParameterDiscreteValue
            Dim pvKoiCeni As New ParameterDiscreteValue
            Dim pvGrp As New ParameterDiscreteValue
            pvDanok1.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(pvDanok1)
            ' Here Danok goes to "PrikSoDanok", while PromTar and TekZal send it to "SoDanok".
            oRpt.DataDefinition.ParameterFields("PrikSoDanok").ApplyCurrentValues(pvCollection)
            pvKoiCeni.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(pvKoiCeni)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)
            pvDanok2.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(pvDanok2)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)
            pvGrp.Value = sGrpBy
            pvCollection.Clear()
            pvCollection.Add(pvGrp)
            ' The grouping choice is applied to "GroupBy", while TekZal applies its sGrpBy to
            ' "GrpBy".
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub TekZal(ByVal Stavki As String, ByVal Danok As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal sKojaCena As String, ByVal DalieSoDanok As String, ByVal sPrikVredn As String, ByVal PrikPoEdMera As String, ByVal PrikUL As String, ByVal PrikLok As String, ByVal PrikImeArt2 As String, ByVal sGrpBy As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal PrikAltSifra As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pvPrikStavki As New ParameterDiscreteValue
            Dim pvDanok1 As New ParameterDiscreteValue
            Dim pvDanok2 As New ParameterDiscreteValue
            Dim pvPrikPakuv As New ParameterDiscreteValue
            Dim pvPrikTezina As New ParameterDiscreteValue
            Dim pvKojaCena As New ParameterDiscreteValue
            Dim pvPrikVredn As New ParameterDiscreteValue
            Dim pvGrp As New ParameterDiscreteValue
            Dim pvPrikAltSifra As New ParameterDiscreteValue
            Dim pvPrikPoEdMera As New ParameterDiscreteValue
            Dim pvPrikUL As New ParameterDiscreteValue
            Dim pvPrikLok As New ParameterDiscreteValue
            Dim pvPrikImeArt2 As New ParameterDiscreteValue
            ' An empty KolicOd or KolicDo is widened to a very large negative or positive bound,
            ' so a single given limit still produces a complete two-sided filter.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"
            pvDanok1.Value = Danok
            pvCollection.Clear()
            pvCollection.Add(pvDanok1)
            ' All fifteen arguments are strings. KolicOd and KolicDo are not applied as
            ' parameters; they are used only for the filter built at the end.
            oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)
            pvPrikStavki.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(pvPrikStavki)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
            pvPrikPakuv.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(pvPrikPakuv)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)
            pvPrikTezina.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(pvPrikTezina)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)
            pvKojaCena.Value = sKojaCena
            pvCollection.Clear()
            pvCollection.Add(pvKojaCena)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)
            pvDanok2.Value = DalieSoDanok
            pvCollection.Clear()
            pvCollection.Add(pvDanok2)
            oRpt.DataDefinition.ParameterFields("DalieSoDanok").ApplyCurrentValues(pvCollection)
            pvPrikVredn.Value = sPrikVredn
            pvCollection.Clear()
            pvCollection.Add(pvPrikVredn)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)
            pvPrikPoEdMera.Value = PrikPoEdMera
            pvCollection.Clear()
            pvCollection.Add(pvPrikPoEdMera)
            oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)
            pvPrikUL.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(pvPrikUL)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)
            pvPrikLok.Value = PrikLok
            pvCollection.Clear()
            pvCollection.Add(pvPrikLok)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)
            pvPrikImeArt2.Value = PrikImeArt2
            pvCollection.Clear()
            pvCollection.Add(pvPrikImeArt2)
            oRpt.DataDefinition.ParameterFields("PrikImeArt2").ApplyCurrentValues(pvCollection)
            pvGrp.Value = sGrpBy
            pvCollection.Clear()
            pvCollection.Add(pvGrp)
            ' sGrpBy is applied to the report parameter "GrpBy".
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            pvPrikAltSifra.Value = PrikAltSifra
            pvCollection.Clear()
            pvCollection.Add(pvPrikAltSifra)
            oRpt.DataDefinition.ParameterFields("PrikAltSifra").ApplyCurrentValues(pvCollection)

            ' KolicOd equal to "ne" turns the filter off and leaves the report's existing
            ' selection formula in place. KolicDo cannot turn it off.
            If KolicOd <> "ne" Then
                Dim sFormula As String
                sFormula = ""
                ' The bounds are inserted as text into the formula, so they must be valid numbers
                ' in Crystal formula syntax. For example, KolicOd "5" with an empty KolicDo gives
                ' {@Vl-Iz}>=5 and {@Vl-Iz}<=9999999999999999999.99.
                sFormula = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
                ' Assigning the formula replaces any selection formula the report already had; it
                ' is not combined with it.
                oRpt.DataDefinition.RecordSelectionFormula = sFormula
            End If

        End If
    End Sub

End Class
