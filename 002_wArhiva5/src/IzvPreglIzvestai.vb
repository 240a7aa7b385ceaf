' Runs reports whose data comes from a named stored procedure, and reacts to a row the user picks
' in the result table. The overridden handler checks which procedure produced the table; for the
' two archive ledger procedures it opens the archived document that belongs to that row. The other
' methods copy caller strings into named Crystal Reports parameter fields of oRpt, one at a time
' through the shared pvCollection. They do this only when the output mode sOutput is E, P, G or
' XLS. Because they all use oRpt, the report must be loaded before any of them is called.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class IzvPreglIzvestai
    Public gSifraOe As String
    Public gGrupaOe As String
    ''' <summary>
    ''' Public state the caller may set: this one starts as Kupuvac, and sPrikSost below starts as
    ''' "N".
    ''' </summary>
    Public gKupuvacDobavuvac As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
    Public UplatenPromet As Decimal
    Public sPrikSost As String = "N"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Passes the report file, stored procedure, title, comment, author and output mode unchanged
    ''' to the base constructor.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wOutputNa As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor, wOutputNa)
    End Sub

    ''' <summary>
    ''' Called with a zero-based row index into gTabelata and the picked column name. The procedure
    ''' name is lowercased and trimmed before the comparisons, so " ARH_Delovodnik " still selects
    ''' the arh_delovodnik branch; the branches are chosen by procedure name alone.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim sImeSp_Ok As String = sImeStProc.ToLower.Trim
        Dim sImeKolona As String = ImeNaPoleto.ToLower.Trim
        If sImeSp_Ok = "sp_soart_zaliha_oe" Or sImeSp_Ok = "sp_zaliha_datum" Then
            ' Each branch reads its columns by name from the chosen row. A column the table lacks
            ' raises an error at this point, while a DBNull value becomes an empty string through
            ' ToString.
            Dim gSifraArt As String = gTabelata.Rows(TekRedNulaBaziran)("sifra_art").ToString
        ElseIf sImeSp_Ok = "sp_stavr_prom_art_n" Or sImeSp_Ok = "sp_stavr_prom_art_n_nab" Then
            Dim gSifraArt As String = gTabelata.Rows(TekRedNulaBaziran)("sifra_art").ToString
        ElseIf sImeSp_Ok = "sp_anal_matdok" Or sImeSp_Ok = "sp_stavr_kart_art" Or _
               sImeSp_Ok = "sp_stavr_kartart_kup" Or sImeSp_Ok = "sp_stavr_kart_art_vlez" Or _
               sImeSp_Ok = "sp_anal_matdok_art" Or sImeSp_Ok = "sp_stavr_kart_art_izlez" Then
            Dim VlIzl As String = gTabelata.Rows(TekRedNulaBaziran)("VlIzl").ToString
            Dim sifraOe As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
            Dim sifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
            Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
            If VlIzl = "V" Then
            Else
            End If
        ElseIf sImeSp_Ok = "sp_pregled_narac" OrElse sImeSp_Ok = "sp_pregled_narac_art" Then
            Dim Sifra_OE As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
            Dim sifraNar As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Nar").ToString
            Dim BrojNar As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Nar").ToString

        ElseIf sImeSp_Ok = "arh_knigapodviddok" Then
            ' The row's archive year, archive number and sub-numbers identify the document that
            ' PodigniArhivskiDokument opens over the connection cn; the last argument is passed as
            ' an empty string.
            Dim DelovGod As String = gTabelata.Rows(TekRedNulaBaziran)("Delov_God").ToString
            Dim ArhBroj As String = gTabelata.Rows(TekRedNulaBaziran)("Arh_Broj").ToString
            Dim PodBroevi As String = gTabelata.Rows(TekRedNulaBaziran)("PodBroevi").ToString

            UnvPreglarhBroj.PodigniArhivskiDokument(DelovGod, ArhBroj, PodBroevi, cn, "")

        ElseIf sImeSp_Ok = "arh_delovodnik" Then
            ' Reads the same three columns and makes the same call as the arh_knigapodviddok
            ' branch, so both procedures open an archived document the same way.
            Dim DelovGod As String = gTabelata.Rows(TekRedNulaBaziran)("Delov_God").ToString
            Dim ArhBroj As String = gTabelata.Rows(TekRedNulaBaziran)("Arh_Broj").ToString
            Dim PodBroevi As String = gTabelata.Rows(TekRedNulaBaziran)("PodBroevi").ToString

            UnvPreglarhBroj.PodigniArhivskiDokument(DelovGod, ArhBroj, PodBroevi, cn, "")

        Else
            ' Any other procedure name ends here with a message and no further action.
            MsgBox("Nema nareden izvestaj")

        End If
    End Sub
    ''' <summary>
    ''' Fills the report parameters NslKol1 to NslKol5, in that order, with the five strings. For
    ''' any other sOutput value, for example an empty string, nothing is applied and the report
    ''' keeps the values it already had.
    ''' </summary>
    Sub KartPl(ByVal Nsl1 As String, ByVal Nsl2 As String, ByVal Nsl3 As String, ByVal Nsl4 As String, ByVal Nsl5 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            Dim NslK1 As New ParameterDiscreteValue
            Dim NslK2 As New ParameterDiscreteValue
            Dim NslK3 As New ParameterDiscreteValue
            Dim NslK4 As New ParameterDiscreteValue
            Dim NslK5 As New ParameterDiscreteValue

            ' The collection is cleared before each value is added, so every field gets only its own
            ' value.
            NslK1.Value = Nsl1
            Me.pvCollection.Clear()
            Me.pvCollection.Add(NslK1)
            Me.oRpt.DataDefinition.ParameterFields("NslKol1").ApplyCurrentValues(pvCollection)

            NslK2.Value = Nsl2
            Me.pvCollection.Clear()
            Me.pvCollection.Add(NslK2)
            Me.oRpt.DataDefinition.ParameterFields("NslKol2").ApplyCurrentValues(pvCollection)

            NslK3.Value = Nsl3
            Me.pvCollection.Clear()
            Me.pvCollection.Add(NslK3)
            Me.oRpt.DataDefinition.ParameterFields("NslKol3").ApplyCurrentValues(pvCollection)

            NslK4.Value = Nsl4
            Me.pvCollection.Clear()
            Me.pvCollection.Add(NslK4)
            Me.oRpt.DataDefinition.ParameterFields("NslKol4").ApplyCurrentValues(pvCollection)

            NslK5.Value = Nsl5
            Me.pvCollection.Clear()
            Me.pvCollection.Add(NslK5)
            Me.oRpt.DataDefinition.ParameterFields("NslKol5").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets the single report parameter Dejnost, under the same output-mode check as KartPl.
    ''' </summary>
    Sub RekapPersDan(ByVal Dejnost As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim WDejnost As New ParameterDiscreteValue
            WDejnost.Value = Dejnost
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WDejnost)
            Me.oRpt.DataDefinition.ParameterFields("Dejnost").ApplyCurrentValues(pvCollection)

        End If

    End Sub
    ''' <summary>
    ''' Applies the nine form values to parameter fields with the same names, in argument order.
    ''' Each name must match a parameter field defined in oRpt.
    ''' </summary>
    Sub ObrazecNp1(ByVal NazivObvrznik As String, ByVal Adresa As String, ByVal RegBroj As String, _
                   ByVal SifraDejnost As String, ByVal PrezIme As String, ByVal AdresaRab As String, _
                   ByVal brZdrLeg As String, ByVal EMBG As String, ByVal BrBoda As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim WNazivObvrznik As New ParameterDiscreteValue
            Dim WAdresa As New ParameterDiscreteValue
            Dim WRegBroj As New ParameterDiscreteValue
            Dim WSifraDejnost As New ParameterDiscreteValue
            Dim WPrezIme As New ParameterDiscreteValue
            Dim WAdresaRab As New ParameterDiscreteValue
            Dim WbrZdrLeg As New ParameterDiscreteValue
            Dim WEMBG As New ParameterDiscreteValue
            Dim WBrBoda As New ParameterDiscreteValue
            ' All nine values are built first and applied afterwards. Clearing pvCollection before
            ' each Add means the collection holds exactly one value when each field takes it.
            WNazivObvrznik.Value = NazivObvrznik
            WAdresa.Value = Adresa
            WRegBroj.Value = RegBroj
            WSifraDejnost.Value = SifraDejnost
            WPrezIme.Value = PrezIme
            WAdresaRab.Value = AdresaRab
            WbrZdrLeg.Value = brZdrLeg
            WEMBG.Value = EMBG
            WBrBoda.Value = BrBoda
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WNazivObvrznik)
            Me.oRpt.DataDefinition.ParameterFields("NazivObvrznik").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WAdresa)
            Me.oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WRegBroj)
            Me.oRpt.DataDefinition.ParameterFields("RegBroj").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WSifraDejnost)
            Me.oRpt.DataDefinition.ParameterFields("SifraDejnost").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WPrezIme)
            Me.oRpt.DataDefinition.ParameterFields("PrezIme").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WAdresaRab)
            Me.oRpt.DataDefinition.ParameterFields("AdresaRab").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WbrZdrLeg)
            Me.oRpt.DataDefinition.ParameterFields("brZdrLeg").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WEMBG)
            Me.oRpt.DataDefinition.ParameterFields("EMBG").ApplyCurrentValues(pvCollection)
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WBrBoda)
            Me.oRpt.DataDefinition.ParameterFields("BrBoda").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the ImaRab report parameter. The argument has the same name as the method, so inside
    ''' the body ImaRab refers to the string argument.
    ''' </summary>
    Sub ImaRab(ByVal ImaRab As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim WImaRab As New ParameterDiscreteValue
            WImaRab.Value = ImaRab
            Me.pvCollection.Clear()
            Me.pvCollection.Add(WImaRab)
            Me.oRpt.DataDefinition.ParameterFields("ImaRab").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
