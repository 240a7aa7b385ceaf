' Pushes caller-supplied values into parameters of the Crystal report held in oRpt, with one
' method per report layout. Every method first checks sOutput against "E", "P", "G" and "XLS", and
' for any other value returns without touching the report. All methods reuse the single
' pvCollection field. Each value gets its own ParameterDiscreteValue, the collection is cleared,
' the value is added, and ApplyCurrentValues hands it to the named parameter. The loaded report
' must define every parameter name a method uses, and the methods do not depend on being called in
' any order.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Sets the report's "Stavki" and "Podr" parameters, in that order. pvCollection is cleared
    ''' before each, so it holds nothing added before this call.
    ''' </summary>
    Sub OdjavaSerBr(ByVal SoStavki As String, ByVal Podred As String)
        ' For any sOutput value outside these four, nothing below runs and no report parameter is
        ' changed.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue
            pv.Value = SoStavki
            ' Clearing first drops whatever an earlier call left in the shared pvCollection.
            ' Without it, "Stavki" would receive those stale values along with SoStavki.
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
            pv1.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets only the "Stavki" parameter. OdjavaSerBr and AmbKartKom set the same parameter as part
    ''' of larger groups.
    ''' </summary>
    Sub Stavki(ByVal SoStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            pv.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Argument and parameter names differ here: PrikRazlCena goes to the report parameter
    ''' "PrikRazlC", while RokKontr goes to "RokKontr".
    ''' </summary>
    Sub PRNal(ByVal PrikRazlCena As String, ByVal RokKontr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue
            pv.Value = PrikRazlCena
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("PrikRazlC").ApplyCurrentValues(pvCollection)
            pv1.Value = RokKontr
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("RokKontr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets "PrikKolic" and "Podr". The PrikKolic method sets the first of these alone.
    ''' </summary>
    Sub PPSofMag(ByVal PrikKolic As String, ByVal Podr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue
            pv.Value = PrikKolic
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)
            pv1.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Single-parameter form of PPSofMag, which leaves "Podr" as it was.
    ''' </summary>
    Sub PrikKolic(ByVal PrikKolic As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            pv.Value = PrikKolic
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' sStPoOrgEd goes to "StPoOrgEd" and sZbPoArt to "ZbPoArt". The first is fully applied before
    ''' the collection is cleared for the second.
    ''' </summary>
    Sub NeispArtNar(ByVal sStPoOrgEd As String, ByVal sZbPoArt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue

            pv.Value = sStPoOrgEd
            pvCollection.Clear()
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("StPoOrgEd").ApplyCurrentValues(pvCollection)

            pv1.Value = sZbPoArt
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("ZbPoArt").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets nine report parameters in a fixed order and can also change the sort. pvCollection is
    ''' cleared between steps, so every parameter gets only its own value.
    ''' </summary>
    Sub ZalKontrSer(ByVal SoStavki As String, ByVal sPrikPakuv As String, ByVal sPrikTezina As String, ByVal ImeCena As String, ByVal Podred As String, ByVal PrikUL As String, ByVal PrikVredn As String, ByVal sPrikLok As String, ByVal sPocSo As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue 'so stavki
            Dim pv1 As New ParameterDiscreteValue
            Dim pv2 As New ParameterDiscreteValue
            Dim pv3 As New ParameterDiscreteValue
            Dim pv4 As New ParameterDiscreteValue
            Dim pv5 As New ParameterDiscreteValue
            Dim pv6 As New ParameterDiscreteValue
            Dim pv7 As New ParameterDiscreteValue
            Dim pv8 As New ParameterDiscreteValue
            pv.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(pv)
            ' This report's item parameter is named "SoStavki", unlike the "Stavki" used by
            ' Stavki, OdjavaSerBr and AmbKartKom.
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

            pv1.Value = sPrikPakuv
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PrikPakuv").ApplyCurrentValues(pvCollection)

            pv2.Value = sPrikTezina
            pvCollection.Clear()
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

            pv3.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(pv3)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            pv4.Value = PrikUL
            pvCollection.Clear()
            pvCollection.Add(pv4)
            oRpt.DataDefinition.ParameterFields("PrikUL").ApplyCurrentValues(pvCollection)

            pv5.Value = PrikVredn
            pvCollection.Clear()
            pvCollection.Add(pv5)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            pv6.Value = sPrikLok
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("PrikLok").ApplyCurrentValues(pvCollection)

            pv7.Value = sPocSo
            pvCollection.Clear()
            pvCollection.Add(pv7)
            ' sPocSo is stored under the parameter name "SoGrPodg", which does not match the
            ' argument name.
            oRpt.DataDefinition.ParameterFields("SoGrPodg").ApplyCurrentValues(pvCollection)

            pv8.Value = ImeCena
            pvCollection.Clear()
            pvCollection.Add(pv8)
            ' ImeCena is applied last even though it is the fourth argument. The order of the
            ' ApplyCurrentValues calls does not follow the signature.
            oRpt.DataDefinition.ParameterFields("ImeCena").ApplyCurrentValues(pvCollection)
            ' Only the exact string "A" re-sorts the report. Any other Podred value, empty
            ' included, keeps the report's own first sort field. For example, Podred = "A" makes
            ' the report sort ascending by imeart; Podred = "S" leaves the sort untouched.
            If Podred = "A" Then
                Dim fieldDef As FieldDefinition
                ' Looks up the field imeart in the table at index 1 of the report's database. The
                ' report must contain such a table with that field.
                fieldDef = Me.oRpt.Database.Tables(1).Fields("imeart")
                ' Overwrites the existing first sort entry rather than adding one, so the report
                ' must already define at least one sort field.
                oRpt.DataDefinition.SortFields(0).Field = fieldDef
                oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both amounts arrive as Decimal rather than String, as in the other methods, and are passed
    ''' to the parameters as Decimal values.
    ''' </summary>
    Sub KartGAmbalaza(ByVal PrethZadolz As Decimal, ByVal PrethRazdolz As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue
            ' Here the clear comes before the value is assigned. Because nothing is added in
            ' between, the effect is the same as clearing just before Add.
            pvCollection.Clear()
            pv.Value = PrethZadolz
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("PrethZadolz").ApplyCurrentValues(pvCollection)
            pv1.Value = PrethRazdolz
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PrethRazdolz").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets "KojaAmb" alone. AmbKartKom sets the same parameter as the first of its four.
    ''' </summary>
    Sub SostGAmbalaza(ByVal KojaAmb As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            pvCollection.Clear()
            pv.Value = KojaAmb
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("KojaAmb").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets four parameters, clearing the collection before each.
    ''' </summary>
    Sub AmbKartKom(ByVal KojaAmb As String, ByVal Stavki As String, ByVal PoDatum As String, ByVal PoKomint As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            Dim pv1 As New ParameterDiscreteValue
            Dim pv2 As New ParameterDiscreteValue
            Dim pv3 As New ParameterDiscreteValue
            pvCollection.Clear()
            pv.Value = KojaAmb
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("KojaAmb").ApplyCurrentValues(pvCollection)
            pv1.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(pv1)
            ' The Stavki argument here is only a local value for the "Stavki" parameter and has no
            ' link to the Stavki method of the same name.
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
            pv2.Value = PoDatum
            pvCollection.Clear()
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("PoDatum").ApplyCurrentValues(pvCollection)
            pv3.Value = PoKomint
            pvCollection.Clear()
            pvCollection.Add(pv3)
            oRpt.DataDefinition.ParameterFields("PoKomint").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Turns the DaNe argument into the one-letter string that the "ZBT" parameter receives.
    ''' </summary>
    Sub ZBT(ByVal ZBT As DaNe)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            Dim pv As New ParameterDiscreteValue
            pvCollection.Clear()
            ' DaNe.Da gives "D". Every other DaNe value falls through to the Else branch.
            If ZBT = DaNe.Da Then
                pv.Value = "D"
            Else
                ' Any value other than DaNe.Da ends up here, so the parameter is never left unset
                ' once the output check passes.
                pv.Value = "N"
            End If
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("ZBT").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
