' Two methods copy caller-supplied values into the Crystal Reports document held in oRpt before it
' is output. DevFakt fills invoice-style parameters, splits two long texts across paired
' parameters and sets two RTF formula fields. Kalk fills price, tax and cash-register parameters,
' choosing some of them by the TipObrazec it receives. Both work through the shared pvCollection:
' it is cleared, given one value, then applied to a named parameter, and this is repeated for each
' parameter. Both act only when sOutput is E, P, G or XLS. The report loaded in oRpt must define
' every parameter, formula field and sort field named here, or the lookups fail.
#Region " Imports "


Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System
Imports System.Data
Imports wArhiva5.Funkcii
Imports VB = Microsoft.VisualBasic
#End Region

Partial  Public Class IzvPreglMater
    Inherits wArhiva5.IzvPreglOpst

#Region " Public Methods "


    ''' <summary>
    ''' Each parameter is filled in turn, and the argument and the parameter name do not always
    ''' match. BrojDok goes to "OrgEd", sTar to "TAR1" and Mesto to "SMesto". Tekst2 and Tekst3 can
    ''' be split into a second parameter ("Tekst2a", "Tekst3a"). Podred can set the report's first
    ''' sort field.
    ''' </summary>
    Public Sub DevFakt(ByVal BrojDok As String, _
    ByVal sTar As String, _
    ByVal Podred As String, _
    ByVal ImeVal As String, _
    ByVal ImePret As String, _
    ByVal Adresa As String, _
    ByVal Mesto As String, _
    ByVal Smetka As String, _
    ByVal Banka As String, _
    ByVal DDVBroj As String, _
    ByVal Telefon As String, _
    ByVal EMail As String, _
    ByVal SlobTekst As String, _
    ByVal Tekst2 As String, _
    ByVal Tekst3 As String, _
    ByVal Tekst4 As String, _
    ByVal Tekst5 As String, _
    ByVal Tekst6 As String, _
    ByVal Koleti As String, _
    ByVal Bruto As String, _
    ByVal Neto As String, _
    ByVal Swift As String, _
    ByVal Vozilo As String, _
    ByVal sIznosSoBukvi As String, _
    ByVal Paleti As String, _
    ByVal Tekst7 As String, _
    ByVal TekstPred As String, _
    ByVal dDevIznos As Decimal, _
    ByVal PrikBarKod As String)
        Dim fieldDefs As FormulaFieldDefinitions
        Dim fieldDef As FormulaFieldDefinition
        Dim crField As CrystalDecisions.CrystalReports.Engine.FieldDefinition

        ' BrRedoviVo2 and BrRedoviVo3 hold the trimmed lengths of Tekst2 and Tekst3, and BrRedovi
        ' and BrRedovi2 hold the points where those texts are split.
        Dim BrRedovi, BrRedovi2, BrRedoviVo2, BrRedoviVo3 As Integer
        Dim crDVPBroj, crFirma As ParameterDiscreteValue
        Dim crBanka, crSmetka, crDDVBroj As ParameterDiscreteValue
        Dim crTelefon, CrEMail, crTekst7 As ParameterDiscreteValue
        Dim crTekst2, crTekst2a, crTekst3, crTekst3a, crBruto, crIznos, crPaleti, crBarKod As ParameterDiscreteValue
        Dim crAdresa, crMesto, crImeVal, crKoleti, crNeto As ParameterDiscreteValue
        Dim sTekst2, sTekst2a, sTekst3, sTekst3a As String
        Dim crTekst4, crTekst5, crTekst6, crVozilo, crIznosSoBukvi As ParameterDiscreteValue


        'da se snimi vo kolekcija 

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            crDVPBroj = New ParameterDiscreteValue
            crFirma = New ParameterDiscreteValue
            crImeVal = New ParameterDiscreteValue
            crKoleti = New ParameterDiscreteValue
            crBruto = New ParameterDiscreteValue
            crNeto = New ParameterDiscreteValue
            crSmetka = New ParameterDiscreteValue
            crVozilo = New ParameterDiscreteValue
            crIznosSoBukvi = New ParameterDiscreteValue
            crPaleti = New ParameterDiscreteValue
            crIznos = New ParameterDiscreteValue
            crBarKod = New ParameterDiscreteValue

            ' Every parameter below follows the same steps. The value is set, pvCollection is
            ' cleared, and the value is the only item added before ApplyCurrentValues. Without the
            ' Clear, values left in the collection from the previous parameter would be applied as
            ' well.
            crDVPBroj.Value = BrojDok
            pvCollection.Clear()
            pvCollection.Add(crDVPBroj)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            crFirma.Value = sTar
            pvCollection.Clear()
            pvCollection.Add(crFirma)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            crImeVal.Value = ImeVal
            pvCollection.Clear()
            pvCollection.Add(crImeVal)
            oRpt.DataDefinition.ParameterFields("ImeVal").ApplyCurrentValues(pvCollection)

            crKoleti.Value = Koleti
            pvCollection.Clear()
            pvCollection.Add(crKoleti)
            oRpt.DataDefinition.ParameterFields("Koleti").ApplyCurrentValues(pvCollection)

            crBruto.Value = Bruto
            pvCollection.Clear()
            pvCollection.Add(crBruto)
            oRpt.DataDefinition.ParameterFields("Bruto").ApplyCurrentValues(pvCollection)

            crNeto.Value = Neto
            pvCollection.Clear()
            pvCollection.Add(crNeto)
            oRpt.DataDefinition.ParameterFields("Neto").ApplyCurrentValues(pvCollection)

            ' The Swift argument goes through the crSmetka object, which is replaced further down
            ' before Smetka is applied.
            crSmetka.Value = Swift
            pvCollection.Clear()
            pvCollection.Add(crSmetka)
            oRpt.DataDefinition.ParameterFields("Swift").ApplyCurrentValues(pvCollection)

            crVozilo.Value = Vozilo
            pvCollection.Clear()
            pvCollection.Add(crVozilo)
            oRpt.DataDefinition.ParameterFields("Vozilo").ApplyCurrentValues(pvCollection)

            crIznosSoBukvi.Value = sIznosSoBukvi
            pvCollection.Clear()
            pvCollection.Add(crIznosSoBukvi)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)

            crPaleti.Value = Paleti
            pvCollection.Clear()
            pvCollection.Add(crPaleti)
            oRpt.DataDefinition.ParameterFields("Paleti").ApplyCurrentValues(pvCollection)

            ' PrikBarKod is passed through as the caller's string, with no checking here.
            crBarKod.Value = PrikBarKod 
            pvCollection.Clear()
            pvCollection.Add(crBarKod)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)


            ' crFirma and crSmetka get new objects instead of a new Value. The earlier objects are
            ' already applied to sTar and Swift, and changing their Value would change those
            ' entries too.
            crFirma = New ParameterDiscreteValue
            crBanka = New ParameterDiscreteValue
            crAdresa = New ParameterDiscreteValue
            crMesto = New ParameterDiscreteValue
            crSmetka = New ParameterDiscreteValue
            crDDVBroj = New ParameterDiscreteValue
            crTelefon = New ParameterDiscreteValue
            CrEMail = New ParameterDiscreteValue
            crTekst2 = New ParameterDiscreteValue
            crTekst2a = New ParameterDiscreteValue
            crTekst3 = New ParameterDiscreteValue
            crTekst3a = New ParameterDiscreteValue
            crTekst4 = New ParameterDiscreteValue
            crTekst5 = New ParameterDiscreteValue
            crTekst6 = New ParameterDiscreteValue
            crTekst7 = New ParameterDiscreteValue

            ' ImePret is sent through the fresh crFirma object, so "TAR1" keeps the sTar value
            ' applied earlier.
            crFirma.Value = ImePret
            pvCollection.Clear()
            pvCollection.Add(crFirma)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)
            crAdresa.Value = Adresa
            pvCollection.Clear()
            pvCollection.Add(crAdresa)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)
            crMesto.Value = Mesto
            pvCollection.Clear()
            pvCollection.Add(crMesto)
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)
            crSmetka.Value = Smetka
            pvCollection.Clear()
            pvCollection.Add(crSmetka)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)
            crBanka.Value = Banka
            pvCollection.Clear()
            pvCollection.Add(crBanka)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)
            crDDVBroj.Value = DDVBroj
            pvCollection.Clear()
            pvCollection.Add(crDDVBroj)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            crTelefon.Value = Telefon
            pvCollection.Clear()
            pvCollection.Add(crTelefon)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)
            CrEMail.Value = EMail
            pvCollection.Clear()
            pvCollection.Add(CrEMail)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)
            ' Lengths are taken from the trimmed texts, and Mid below cuts the trimmed ones.
            BrRedoviVo2 = Len(Tekst2.Trim)
            BrRedoviVo3 = Len(Tekst3.Trim)
            sTekst2 = ""
            sTekst2a = ""
            sTekst3 = ""
            sTekst3a = ""

            ' A trimmed text longer than 250 characters is cut into two halves. Math.Round rounds
            ' halves to even, and ObjVoInt turns the result into the split point. For 301
            ' characters, 150.5 rounds to 150, so "Tekst2" gets characters 1 to 150 and "Tekst2a"
            ' gets the remaining 151. For 253 characters, 126.5 rounds to 126 and the second part
            ' holds 127. At exactly 250 characters no split happens.
            If BrRedoviVo2 > 250 Then
                BrRedovi = ObjVoInt(Round(BrRedoviVo2 / 2))
                sTekst2 = Mid(Tekst2.Trim, 1, BrRedovi)
                sTekst2a = Mid(Tekst2.Trim, BrRedovi + 1, BrRedoviVo2 - BrRedovi)
            Else
                sTekst2 = Tekst2
                sTekst2a = ""
            End If
            ' The same 250-character rule and half-even split point apply to Tekst3 and "Tekst3a".
            ' For example, 401 characters gives 200.5, rounded to 200, then 200 and 201.
            If BrRedoviVo3 > 250 Then
                BrRedovi2 = ObjVoInt(Round(BrRedoviVo3 / 2))
                sTekst3 = Mid(Tekst3.Trim, 1, BrRedovi2)
                sTekst3a = Mid(Tekst3.Trim, BrRedovi2 + 1, BrRedoviVo3 - BrRedovi2)
            Else
                sTekst3 = Tekst3
                sTekst3a = ""

            End If

            ' SlobTekst and TekstPred are not parameters. They replace the formula text of the
            ' "SlobodenTekst" and "TekstPred" formula fields with whatever KreirajRTF returns.
            fieldDefs = oRpt.DataDefinition.FormulaFields
            fieldDef = fieldDefs.Item("SlobodenTekst")

            ' The value is assigned as formula text, so its content must be valid for the report's
            ' formula language. An item name that does not exist in FormulaFields makes the lookup
            ' fail.
            fieldDef.Text = KreirajRTF(SlobTekst)
            fieldDef = fieldDefs.Item("TekstPred")
            fieldDef.Text = KreirajRTF(TekstPred)


            ' The split halves are applied even when empty, so a report reading "Tekst2a" or
            ' "Tekst3a" always gets a value, possibly an empty string.
            crTekst2.Value = sTekst2
            pvCollection.Clear()
            pvCollection.Add(crTekst2)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)


            crTekst2a.Value = sTekst2a
            pvCollection.Clear()
            pvCollection.Add(crTekst2a)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            crTekst3.Value = sTekst3
            pvCollection.Clear()
            pvCollection.Add(crTekst3)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            crTekst3a.Value = sTekst3a
            pvCollection.Clear()
            pvCollection.Add(crTekst3a)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            ' Tekst4 through Tekst7 are passed as received, without trimming or splitting.
            crTekst4.Value = Tekst4
            pvCollection.Clear()
            pvCollection.Add(crTekst4)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            crTekst5.Value = Tekst5
            pvCollection.Clear()
            pvCollection.Add(crTekst5)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            crTekst6.Value = Tekst6
            pvCollection.Clear()
            pvCollection.Add(crTekst6)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            crTekst7.Value = Tekst7
            pvCollection.Clear()
            pvCollection.Add(crTekst7)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)

            ' pvCollection is cleared before the amount is set here, unlike the other parameters,
            ' but the effect is the same: only crIznos is applied.
            pvCollection.Clear()
            ' dDevIznos stays a Decimal, so "DevIznos" receives a number rather than a formatted
            ' string.
            crIznos.Value = dDevIznos
            pvCollection.Add(crIznos)
            oRpt.DataDefinition.ParameterFields("DevIznos").ApplyCurrentValues(pvCollection)

            ' "A" sorts by imeart and "S" sorts by sifra_art, both ascending, using the second
            ' table (index 1). Any other Podred leaves the sort defined in the report. The report
            ' needs at least one sort field for SortFields(0) to exist.
            If Podred = "A" Then
                crField = oRpt.Database.Tables.Item(1).Fields("imeart")
                oRpt.DataDefinition.SortFields(0).Field = crField
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            ElseIf Podred = "S" Then
                crField = oRpt.Database.Tables.Item(1).Fields("sifra_art")
                oRpt.DataDefinition.SortFields(0).Field = crField
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder

            End If
        End If

    End Sub


    ''' <summary>
    ''' Kalk fills price names, tax flags and cash amounts, plus BrojDok as "OrgEd" and sTar as
    ''' "TAR1". It applies form-specific parameters chosen by KojObrazec, sets the "SlobodenTekst"
    ''' formula, and can sort by imeart on the first table.
    ''' </summary>
    Public Sub Kalk(ByVal BrojDok As String, _
    ByVal sMarza As String, _
    ByVal dToc200 As Decimal, _
    ByVal sTar As String, _
    ByVal Podred As String, _
    ByVal Kasa As Decimal, _
    ByVal DaliIspr As String, _
    ByVal KojObrazec As TipObrazec, _
    ByVal SlobTekst As String, _
    ByVal KasaPoDDV As Decimal, _
    ByVal sImeCena1 As String, _
    ByVal sDalieSoDanok1 As String, _
    ByVal sImeCena2 As String, _
    ByVal sDalieSoDanok2 As String, _
    ByVal DaliPrenosnica As String, _
    ByVal OrgEdPoNabavni As String, _
    ByVal PrikPodg As String, _
    ByVal TrebCenaSoDanok As String, _
    ByVal DDVBroj As String)

        Dim fieldDefs As FormulaFieldDefinitions
        Dim fieldDef As FormulaFieldDefinition
        Dim crField As CrystalDecisions.CrystalReports.Engine.FieldDefinition

        ' One ParameterDiscreteValue is made per parameter, so no object is shared between two
        ' applied parameters.
        Dim crANal, crTar, crToc200 As ParameterDiscreteValue
        Dim crDaliIspr, crImeCena1, crDanokCena1, crImeCena2, crDanokCena2, crBrNal As ParameterDiscreteValue
        Dim crOrgEdPoNabavni, crPrikPodg, crTrebCenaSoDanok, crKasa, crKasaPoDDV As ParameterDiscreteValue
        Dim crDDVBroj, crDaliPrenosnica, crMarza As ParameterDiscreteValue

        'da se snimi vo kolekcija 
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then

            crANal = New ParameterDiscreteValue
            crToc200 = New ParameterDiscreteValue
            crBrNal = New ParameterDiscreteValue
            crTar = New ParameterDiscreteValue
            crKasa = New ParameterDiscreteValue
            crKasaPoDDV = New ParameterDiscreteValue
            crDaliIspr = New ParameterDiscreteValue
            crMarza = New ParameterDiscreteValue
            crDDVBroj = New ParameterDiscreteValue
            crImeCena1 = New ParameterDiscreteValue
            crImeCena2 = New ParameterDiscreteValue
            crDanokCena1 = New ParameterDiscreteValue
            crDanokCena2 = New ParameterDiscreteValue
            crDaliPrenosnica = New ParameterDiscreteValue
            crOrgEdPoNabavni = New ParameterDiscreteValue
            crPrikPodg = New ParameterDiscreteValue
            crTrebCenaSoDanok = New ParameterDiscreteValue


            ' The collection is cleared first because it is shared and may still hold the value
            ' applied by an earlier call.
            pvCollection.Clear()
            
            crImeCena1.Value = sImeCena1
            pvCollection.Add(crImeCena1)
            oRpt.DataDefinition.ParameterFields("ImeCena1").ApplyCurrentValues(pvCollection)

            crImeCena2.Value = sImeCena2
            pvCollection.Clear()
            pvCollection.Add(crImeCena2)
            oRpt.DataDefinition.ParameterFields("ImeCena2").ApplyCurrentValues(pvCollection)

            crDanokCena1.Value = sDalieSoDanok1
            pvCollection.Clear()
            pvCollection.Add(crDanokCena1)
            oRpt.DataDefinition.ParameterFields("DanokCena1").ApplyCurrentValues(pvCollection)

            crDanokCena2.Value = sDalieSoDanok2
            pvCollection.Clear()
            pvCollection.Add(crDanokCena2)
            oRpt.DataDefinition.ParameterFields("DanokCena2").ApplyCurrentValues(pvCollection)

            crANal.Value = BrojDok
            pvCollection.Clear()
            pvCollection.Add(crANal)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            ' The value applied to "BrNal" is sMarza.
            crBrNal.Value = sMarza 
            pvCollection.Clear()
            pvCollection.Add(crBrNal)
            oRpt.DataDefinition.ParameterFields("BrNal").ApplyCurrentValues(pvCollection)

            crTar.Value = sTar
            pvCollection.Clear()
            pvCollection.Add(crTar)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            crDaliIspr.Value = DaliIspr
            pvCollection.Clear()
            pvCollection.Add(crDaliIspr)
            oRpt.DataDefinition.ParameterFields("DaliIspr").ApplyCurrentValues(pvCollection)

            ' OrgEdPoNabavni is applied for every form type. PrikPodg, TrebCenaSoDanok and DDVBroj
            ' are applied only for the form types handled below.
            crOrgEdPoNabavni.Value = OrgEdPoNabavni
            pvCollection.Clear()
            pvCollection.Add(crOrgEdPoNabavni)
            oRpt.DataDefinition.ParameterFields("OrgEdPoNabavni").ApplyCurrentValues(pvCollection)

            ' Priemnica and Trebuvanje receive PrikPodg and TrebCenaSoDanok. PLT receives DDVBroj.
            ' Any other TipObrazec sets none of these three, so those parameters keep whatever
            ' values they already had in the report.
            Select Case KojObrazec
                Case TipObrazec.Priemnica, TipObrazec.Trebuvanje    'prietnica samo podgotovka
                    crPrikPodg.Value = PrikPodg
                    pvCollection.Clear()
                    pvCollection.Add(crPrikPodg)
                    oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

                    crTrebCenaSoDanok.Value = TrebCenaSoDanok
                    pvCollection.Clear()
                    pvCollection.Add(crTrebCenaSoDanok)
                    oRpt.DataDefinition.ParameterFields("TrebCenaSoDanok").ApplyCurrentValues(pvCollection)

                Case TipObrazec.PLT
                    crDDVBroj.Value = DDVBroj
                    pvCollection.Clear()
                    pvCollection.Add(crDDVBroj)
                    oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            End Select

 
            ' As in DevFakt, the free text becomes RTF formula text through KreirajRTF instead of
            ' a parameter value.
            fieldDefs = oRpt.DataDefinition.FormulaFields
            fieldDef = fieldDefs.Item("SlobodenTekst")
            fieldDef.Text = KreirajRTF(SlobTekst)

            crDaliPrenosnica.Value = DaliPrenosnica
            pvCollection.Clear()
            pvCollection.Add(crDaliPrenosnica)
            oRpt.DataDefinition.ParameterFields("DaliPrenosnica").ApplyCurrentValues(pvCollection)

            ' This Clear drops the "DaliPrenosnica" value before Kasa is added. Without it, both
            ' values would be applied to "Kasa".
            pvCollection.Clear()
            
            ' Kasa, KasaPoDDV and dToc200 are passed as Decimal values, unformatted.
            crKasa.Value = Kasa
            pvCollection.Add(crKasa)
            oRpt.DataDefinition.ParameterFields("Kasa").ApplyCurrentValues(pvCollection)

            crKasaPoDDV.Value = KasaPoDDV
            pvCollection.Clear()
            pvCollection.Add(crKasaPoDDV)
            oRpt.DataDefinition.ParameterFields("KasaPoDDV").ApplyCurrentValues(pvCollection)

            crToc200.Value = dToc200
            pvCollection.Clear()
            pvCollection.Add(crToc200)
            oRpt.DataDefinition.ParameterFields("Toc200").ApplyCurrentValues(pvCollection)

            ' Only "A" is handled here, sorting ascending by imeart on the first table (index 0).
            ' Any other Podred keeps the report's own sort.
            If Podred = "A" Then
                crField = oRpt.Database.Tables.Item(0).Fields("imeart")
                oRpt.DataDefinition.SortFields(0).Field = crField
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If
        End If

    End Sub
#End Region

End Class
