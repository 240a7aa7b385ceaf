' Fills the Crystal Reports document oRpt with parameter values, formula text and sort order for
' several material reports, including invoice-style forms chosen by TipObrazec. Each public method
' acts only when sOutput is E, P, G or XLS. For every value it clears the shared pvCollection,
' adds one ParameterDiscreteValue and applies that to the named parameter field of oRpt. The
' report must already be loaded and must define these parameter and formula names and at least one
' sort field before any method runs. SprovediOdNestoStoIzbra overrides a base hook: it takes a
' zero-based row of gTabelata and branches on the stored procedure name.
Partial Public Class IzvPreglMater
    Inherits wArhiva5.IzvPreglOpst


    Public gSifraOe As String, gGrupaOe As String
    ''' <summary>
    ''' Starts as KupuvacDobavuvac.Kupuvac until a caller assigns another value.
    ''' </summary>
    Public gKupuvacDobavuvac As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
    Public UplatenPromet As Decimal

    Public sPrikSost As String = "N"

    ''' <summary>
    ''' Designer container; only the parameterless constructor creates it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' Releases the designer container only when it exists. The six-argument constructor never
    ''' calls InitializeComponent, so components stays Nothing for those instances, and the check
    ''' keeps Dispose from failing. The base Dispose runs last in both cases.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Designer constructor; InitializeComponent creates the components container that Dispose
    ''' later releases.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    ''' <summary>
    ''' Hands the report name, stored procedure name, title, comment, author and output code
    ''' straight to the base constructor. No designer container is created on this path.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wOutputNa As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor, wOutputNa)

    End Sub

    ''' <summary>
    ''' Reacts to a chosen row: TekRedNulaBaziran is a zero-based index into gTabelata. The branch
    ''' is picked by the stored procedure name in sImeStProc, lowercased and trimmed, so matching
    ''' ignores case and surrounding spaces.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Int32, ByVal ImeNaPoleto As String)
        Dim sImeProc As String

        sImeProc = sImeStProc.ToLower.Trim()
        ImeNaPoleto = ImeNaPoleto.ToLower.Trim()

        ' The first two procedure groups read the article code from column sifra_art of the
        ' selected row.
        If sImeProc = "sp_soart_zaliha_oe" Or sImeProc = "sp_zaliha_datum" Then
            Dim sArt As String = gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString
        ElseIf sImeProc = "sp_stavr_prom_art_n" Or sImeProc = "sp_stavr_prom_art_n_nab" Then
            Dim sArt As String = gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString
        ElseIf sImeProc = ("sp_anal_matdok") Or sImeProc = ("sp_stavr_kart_art") Or sImeProc = ("sp_stavr_kartart_kup") Or sImeProc = ("sp_stavr_kart_art_vlez") Or sImeProc = ("sp_anal_matdok_art") Or sImeProc = ("sp_stavr_kart_art_izlez") Then
            Dim VlIzl As String = gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl").ToString
            Dim OE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim sDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
            Dim sBroj As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString()

            ' VlIzl is compared case-sensitively with "V"; any other value, including an empty
            ' one, takes the Else branch.
            If VlIzl = "V" Then
            Else
            End If
        ElseIf sImeProc = ("sp_pregled_narac") OrElse sImeProc = "sp_pregled_narac_art" Then
            Dim sOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim sNar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nar").ToString()
            Dim sBroj As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nar").ToString()

        Else
            ' Any procedure name not listed above ends here with a message box and no further
            ' action.
            MsgBox("Nema nareden izvestaj")

        End If
    End Sub

    ''' <summary>
    ''' Sets eleven report parameters and sorts the first sort field by Datum_Dok. Nothing happens
    ''' unless sOutput is E, P, G or XLS, so for other output codes the report keeps whatever values
    ''' and order it already had.
    ''' </summary>
    Public Sub KarticaArtikal(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal, ByVal RazlNeto As Decimal, _
    ByVal RazlDan As Decimal, ByVal sSoDDV As String, ByVal sSoRazlCeni As String, ByVal PrCena As String, ByVal RO As String, ByVal PrikMagCeni As String, ByVal ImaKomint As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim SortFields As CrystalDecisions.CrystalReports.Engine.FieldDefinition
            Dim eKolicVlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eKolicIzlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eVrVlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eVrIzlez As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eRazlNeto As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eRazlDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eSoDDV As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eDalisUB As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eProdavCena As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ePokaziMagCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eImaKomint As New CrystalDecisions.Shared.ParameterDiscreteValue

            eKolicVlez.Value = KolVl
            ' Clearing before each Add leaves exactly one discrete value in the shared collection.
            ' Without it, ApplyCurrentValues would also receive the values meant for earlier
            ' parameters.
            pvCollection.Clear()
            pvCollection.Add(eKolicVlez)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)

            eKolicIzlez.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(eKolicIzlez)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)

            eVrVlez.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(eVrVlez)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)

            eVrIzlez.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(eVrIzlez)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)

            eRazlNeto.Value = RazlNeto
            pvCollection.Clear()
            pvCollection.Add(eRazlNeto)
            ' The report's parameter names, not the argument names, decide the binding: RazlNeto
            ' fills TAR1 and RazlDan fills TAR2.
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            eRazlDan.Value = RazlDan
            pvCollection.Clear()
            pvCollection.Add(eRazlDan)
            oRpt.DataDefinition.ParameterFields("TAR2").ApplyCurrentValues(pvCollection)

            ' sSoDDV fills VI and sSoRazlCeni fills DaliSub; these are passed as strings exactly
            ' as given.
            eSoDDV.Value = sSoDDV
            pvCollection.Clear()
            pvCollection.Add(eSoDDV)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)

            eDalisUB.Value = sSoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(eDalisUB)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            eProdavCena.Value = PrCena
            pvCollection.Clear()
            pvCollection.Add(eProdavCena)
            oRpt.DataDefinition.ParameterFields("ProdCena").ApplyCurrentValues(pvCollection)

            ePokaziMagCeni.Value = PrikMagCeni
            pvCollection.Clear()
            pvCollection.Add(ePokaziMagCeni)
            oRpt.DataDefinition.ParameterFields("PoMagCeni").ApplyCurrentValues(pvCollection)

            eImaKomint.Value = ImaKomint
            pvCollection.Clear()
            pvCollection.Add(eImaKomint)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)

            ' Sorting takes the Datum_Dok column of the report's first table and overwrites sort
            ' slot 0, so the report must already define at least one sort field.
            SortFields = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = SortFields
            ' Only RO = "O" gives ascending order. Any other value, for example "R" or an empty
            ' string, sorts descending.
            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes seven values into report parameters of the same names, again only for E, P, G and XLS
    ''' output; it sets no sort order or formula text.
    ''' </summary>
    Public Sub TrgKniga(ByVal ProdVredn As Decimal, ByVal VkalkDan As Decimal, ByVal ObvrskaDan As Decimal, ByVal VrednProd As Decimal, _
    ByVal DatPoc As String, ByVal NabVredn As Decimal, ByVal DDVBroj As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim eProdVredn As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eVkalkDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eObvrskaDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eVrednProd As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eDatPoc As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eNabVredn As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eDDV As New CrystalDecisions.Shared.ParameterDiscreteValue


            ' DatPoc arrives as a string and is handed over unchanged, so its format is whatever
            ' the caller produced. Each parameter is applied independently, so the order of these
            ' blocks does not affect the report.
            eDatPoc.Value = DatPoc
            pvCollection.Clear()
            pvCollection.Add(eDatPoc)
            oRpt.DataDefinition.ParameterFields("DatPoc").ApplyCurrentValues(pvCollection)

            eDDV.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(eDDV)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            ' The collection is emptied before NabVredn's value is set rather than just before
            ' Add. The effect is the same one-value-per-parameter rule used elsewhere.
            pvCollection.Clear()

            eNabVredn.Value = NabVredn
            pvCollection.Add(eNabVredn)
            oRpt.DataDefinition.ParameterFields("NabVredn").ApplyCurrentValues(pvCollection)

            eProdVredn.Value = ProdVredn
            pvCollection.Clear()
            pvCollection.Add(eProdVredn)
            oRpt.DataDefinition.ParameterFields("ProdVredn").ApplyCurrentValues(pvCollection)

            eVkalkDan.Value = VkalkDan
            pvCollection.Clear()
            pvCollection.Add(eVkalkDan)
            oRpt.DataDefinition.ParameterFields("VkalkDan").ApplyCurrentValues(pvCollection)

            eObvrskaDan.Value = ObvrskaDan
            pvCollection.Clear()
            pvCollection.Add(eObvrskaDan)
            oRpt.DataDefinition.ParameterFields("ObvrskaDan").ApplyCurrentValues(pvCollection)

            eVrednProd.Value = VrednProd
            pvCollection.Clear()
            pvCollection.Add(eVrednProd)
            oRpt.DataDefinition.ParameterFields("VrednProd").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Fills the form chosen by KojObrazec with document, party, text and amount parameters, plus
    ''' RTF formula text and an optional sort, only for E, P, G and XLS output.
    ''' </summary>
    Public Sub Fakt(ByVal BrojDok As String, ByVal sMarza As String, ByVal dToc200 As Decimal, ByVal sTar As String, ByVal Podred As String, ByVal Kasa As Decimal, ByVal DaliIspr As String, _
    ByVal KojObrazec As TipObrazec, ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, _
    ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal SlobTekst As String, ByVal Tekst2 As String, _
    ByVal Tekst3 As String, ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal KasaPoDDV As Decimal, ByVal sIznosSoBukvi As String, ByVal Patnik As String, _
    ByVal Tekst7 As String, ByVal Opis3 As String, ByVal Opis4 As String, ByVal PrikPodg As String, ByVal TekstPred As String, ByVal Razdrobi As String, ByVal PrikBarKod As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim SortFields As CrystalDecisions.CrystalReports.Engine.FieldDefinition

            Dim eBrojDok As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eToc200 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eMarza As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTar As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ePatnik As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eKasa As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eKasaPoDDV As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eOpis3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eOpis4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ePrPodg As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ePrikBarKod As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eRazdrobi As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' The trimmed CijaNarac setting decides below whether sorting follows Podred A, S or
            ' K, or the PodrPoLokac formula. It is read even when no sort ends up applied.
            Dim sProcCena As String = TekParam.ZemiStr("CijaNarac").Trim

            eBrojDok.Value = BrojDok
            pvCollection.Clear()
            pvCollection.Add(eBrojDok)
            ' Parameter names differ from argument names here: BrojDok binds to OrgEd, sMarza to
            ' BrNal and sTar to TAR1. Renaming either side must keep these pairings.
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            eMarza.Value = sMarza
            pvCollection.Clear()
            pvCollection.Add(eMarza)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            eTar.Value = sTar
            pvCollection.Clear()
            pvCollection.Add(eTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            ePatnik.Value = Patnik
            pvCollection.Clear()
            pvCollection.Add(ePatnik)
            oRpt.DataDefinition.ParameterFields("Patnik").ApplyCurrentValues(pvCollection)

            eOpis3.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(eOpis3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

            eOpis4.Value = Opis4
            pvCollection.Clear()
            pvCollection.Add(eOpis4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

            ePrPodg.Value = PrikPodg
            pvCollection.Clear()
            pvCollection.Add(ePrPodg)
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            ePrikBarKod.Value = PrikBarKod
            pvCollection.Clear()
            pvCollection.Add(ePrikBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

            Dim eImePret As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eAdresa As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eMesto As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eSmetka As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eBanka As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eDDV As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTelefon As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eEMail As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst2 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst2a As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst3 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst3a As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst4 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst5 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst6 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eTekst7 As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim eIznosSoBukv As New CrystalDecisions.Shared.ParameterDiscreteValue

            Dim ddLenTekst2 As Int32
            Dim ddLenTekst3 As Int32

            ' Lengths are measured after trimming, so trailing spaces alone never push a text over
            ' the 250-character limit.
            ddLenTekst2 = Len(Tekst2.Trim)
            ddLenTekst3 = Len(Tekst3.Trim)

            Dim sTekst2 As String = ""
            Dim sTekst2a As String = ""
            Dim sTekst3 As String = ""
            Dim sTekst3a As String = ""

            ' A text longer than 250 characters is split into two halves, sent to Tekst2 and
            ' Tekst2a. Math.Round rounds a .5 midpoint to the even neighbour. A length of 251
            ' gives 125.5, which rounds to 126: the first part has 126 characters and the second
            ' starts at 127 with the remaining 125. A length of 300 splits 150 and 150.
            If ddLenTekst2 > 250 Then
                Dim oci As Int32 = Konv.ObjVoInt(Math.Round(ddLenTekst2 / 2))
                sTekst2 = Mid(Tekst2, 1, oci)
                sTekst2a = Mid(Tekst2, oci + 1, ddLenTekst2 - oci)
            Else
                ' At 250 or fewer characters the text goes unsplit and the second parameter gets
                ' an empty string, so both parameters are always set.
                sTekst2 = Tekst2
                sTekst2a = ""
            End If

            ' Same halving for Tekst3 into Tekst3 and Tekst3a; for example, 400 characters gives
            ' 200 and 200.
            If ddLenTekst3 > 250 Then
                Dim oci As Int32 = Konv.ObjVoInt(Math.Round(ddLenTekst3 / 2))
                sTekst3 = Mid(Tekst3, 1, oci)
                sTekst3a = Mid(Tekst3, oci + 1, ddLenTekst3 - oci)
            Else
                sTekst3 = Tekst3
                sTekst3a = ""
            End If

            ' Only non-Odobrenie forms get the SlobodenTekst and TekstPred formulas, whose text
            ' UnvFunkcii.KreirajRTF builds from the plain strings. For Odobrenie these formula
            ' names are never looked up, so that form need not define them.
            If KojObrazec <> TipObrazec.Odobrenie Then
                Dim oFormulaFields As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
                Dim oFormulaField As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                oFormulaFields = oRpt.DataDefinition.FormulaFields
                oFormulaField = oFormulaFields.Item("SlobodenTekst")
                oFormulaField.Text = UnvFunkcii.KreirajRTF(SlobTekst)

                oFormulaField = oFormulaFields.Item("TekstPred")
                oFormulaField.Text = UnvFunkcii.KreirajRTF(TekstPred)
            End If

            eImePret.Value = ImePret
            pvCollection.Clear()
            pvCollection.Add(eImePret)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            eAdresa.Value = Adresa
            pvCollection.Clear()
            pvCollection.Add(eAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            eMesto.Value = Mesto
            pvCollection.Clear()
            pvCollection.Add(eMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            eSmetka.Value = Smetka
            pvCollection.Clear()
            pvCollection.Add(eSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            eBanka.Value = Banka
            pvCollection.Clear()
            pvCollection.Add(eBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            eDDV.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(eDDV)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            eTelefon.Value = Telefon
            pvCollection.Clear()
            pvCollection.Add(eTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            eEMail.Value = EMail
            pvCollection.Clear()
            pvCollection.Add(eEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            eTekst2.Value = sTekst2
            pvCollection.Clear()
            pvCollection.Add(eTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            eTekst2a.Value = sTekst2a
            pvCollection.Clear()
            pvCollection.Add(eTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            eTekst3.Value = sTekst3
            pvCollection.Clear()
            pvCollection.Add(eTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            eTekst3a.Value = sTekst3a
            pvCollection.Clear()
            pvCollection.Add(eTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            eTekst4.Value = Tekst4
            pvCollection.Clear()
            pvCollection.Add(eTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            eTekst5.Value = Tekst5
            pvCollection.Clear()
            pvCollection.Add(eTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            eTekst6.Value = Tekst6
            pvCollection.Clear()
            pvCollection.Add(eTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            eTekst7.Value = Tekst7
            pvCollection.Clear()
            pvCollection.Add(eTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            eIznosSoBukv.Value = sIznosSoBukvi
            pvCollection.Clear()
            pvCollection.Add(eIznosSoBukv)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            eRazdrobi.Value = Razdrobi
            pvCollection.Clear()
            pvCollection.Add(eRazdrobi)
            oRpt.DataDefinition.ParameterFields("Razdrobi").ApplyCurrentValues(pvCollection)

            ' As in TrgKniga, the collection is emptied before Kasa's value is set, keeping one
            ' value per parameter.
            pvCollection.Clear()

            eKasa.Value = Kasa
            pvCollection.Add(eKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            eKasaPoDDV.Value = KasaPoDDV
            pvCollection.Clear()
            pvCollection.Add(eKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            eToc200.Value = dToc200
            pvCollection.Clear()
            pvCollection.Add(eToc200)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)

            ' When CijaNarac is anything but KAM, non-Odobrenie forms sort on a column of the
            ' report's second table. Podred A picks imeart, S picks sifra_art and K picks Kto, all
            ' descending. Any other Podred leaves the report's own sort in place.
            If sProcCena <> "KAM" Then
                If KojObrazec <> TipObrazec.Odobrenie Then
                    If Podred = "A" Then
                        ' Tables(1) is the second table of the report's database, so these three
                        ' orders need a report with at least two tables.
                        SortFields = oRpt.Database.Tables(1).Fields("imeart")
                        oRpt.DataDefinition.SortFields(0).Field = SortFields
                        oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                    ElseIf Podred = "S" Then
                        SortFields = oRpt.Database.Tables(1).Fields("sifra_art")
                        oRpt.DataDefinition.SortFields(0).Field = SortFields
                        oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                    ElseIf Podred = "K" Then
                        SortFields = oRpt.Database.Tables(1).Fields("Kto")
                        oRpt.DataDefinition.SortFields(0).Field = SortFields
                        oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                    End If
                End If
            Else
                ' With KAM, only Faktura and the two Ispratnica forms can be re-sorted, and only
                ' for Podred L. That order runs descending by the PodrPoLokac formula field
                ' instead of a table column.
                If KojObrazec = TipObrazec.Faktura OrElse KojObrazec = TipObrazec.IspratnicaBezVrednost OrElse KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                    If Podred = "L" Then
                        SortFields = oRpt.DataDefinition.FormulaFields.Item("PodrPoLokac")
                        oRpt.DataDefinition.SortFields(0).Field = SortFields
                        oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                    End If
                End If
            End If

        End If

    End Sub

End Class
