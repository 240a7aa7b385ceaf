' Turns a menu key such as "a-komint" into an action for the current user. MeniAkt first checks
' the user's entry permission for that key, then walks a long If/ElseIf chain that calls one
' private helper per key. Most helpers build a form, often with a data object, attach it as an MDI
' child of oForm, show it without blocking and store it in the shared PoslForm, which MeniAkt
' returns to its caller. The other helpers open modal dialogs and dispose them, or act directly,
' so PoslForm stays Nothing. MeniMapIme stands apart and only turns a key into its display text
' from a resource table.
Imports Microsoft.VisualBasic
Imports wArhiva5.modPrv
Imports wArhiva5.Korisnik
Imports System.Resources
Public Class MeniAktSite
    Public Shared Event Kraj()

    ''' <summary>
    ''' Holds the window opened by the latest MeniAkt call. It is shared by all callers, so each
    ''' call overwrites it, and it only has meaning as the value MeniAkt has just returned.
    ''' </summary>
    Private Shared PoslForm As Form

    'Akcija koja se izvrsuva pri izbor na edna oprema od menito
    Public Shared Function MeniMapIme(ByVal AktMoznost As String) As String
        ' The key "-" is returned unchanged without touching the resource table. Any other key is
        ' looked up in the table from ResNasi.ResMeniDaj, and ResourceManager.GetString gives
        ' Nothing when the key is absent, so an unknown key yields Nothing rather than an error.
        If AktMoznost = "-" Then
            Return "-"
        Else
            Dim MapRes As ResourceManager = ResNasi.ResMeniDaj
            Return MapRes.GetString(AktMoznost)
        End If
    End Function


    ''' <summary>
    ''' Overload for callers with no extra parameter; it forwards Nothing as NekojParam.
    ''' </summary>
    Public Shared Function MeniAkt(ByVal AktMoznost As String) As Form
        Return MeniAkt(AktMoznost, Nothing)
    End Function
    ''' <summary>
    ''' Returns the MDI child opened for the key. It returns Nothing when the user lacks permission,
    ''' the key is unknown, the action is modal or acts directly, or an exception was raised.
    ''' Example: "a-komint" with permission returns the new MaskKomint, while "a-about" returns
    ''' Nothing once the about box closes.
    ''' </summary>
    Public Shared Function MeniAkt(ByVal AktMoznost As String, _
                                   ByVal NekojParam As String) As Form
        ' Cleared first so that a window from an earlier call is never returned for this one; only
        ' helpers that open a non-modal window set it again.
        PoslForm = Nothing
        ' The permission check uses the menu key itself together with TipOperacija.Vleguvanje. On
        ' refusal JaviNeMoze is called and Nothing is returned before any helper runs.
        If Not TekKorisnik.ImaDozvola(AktMoznost, TipOperacija.Vleguvanje) Then
            JaviNeMoze()
            Return PoslForm
        End If

        ' Keys are compared as exact strings in order and the first matching branch wins; a key
        ' that matches no branch falls through and Nothing is returned.
        Try
            If AktMoznost = "a-katart" Then
            ElseIf AktMoznost = "a-kraj" Then
                ' The a-kraj key closes oForm itself, the window every child here is parented to,
                ' rather than opening anything.
                oForm.Close()
            ElseIf AktMoznost = "a-about" Then
                ZaNas(AktMoznost)
            ElseIf AktMoznost = "a-tekopc" Then
                TekOpc()
            ElseIf AktMoznost = "a-password" Then
                SmeniPwd()
            ElseIf AktMoznost = "a-privorgtip" Then
                PostaviPrivOrgTip(AktMoznost)
            ElseIf AktMoznost = "a-privil" Then
                PostaviPrivilegii(AktMoznost)
            ElseIf AktMoznost = "a-logoff-on" Then
                LogOffOn(AktMoznost)
            ElseIf AktMoznost = "a-pregorged" Then
                PregOrged(AktMoznost)
            ElseIf AktMoznost = "a-pregkomint" Then
                PregKomint(AktMoznost)
            ElseIf AktMoznost = "a-pregarhviddokum" Then
                PregArhVidDokum(AktMoznost)
            ElseIf AktMoznost = "a-orged" Then
                OrgEd(AktMoznost)
            ElseIf AktMoznost = "a-komint" Then
                Komint(AktMoznost)
            ElseIf AktMoznost = "a-backupbaza" Then
                BackupBaza(AktMoznost)
            ElseIf AktMoznost = "a-site1sif" Then
                PolniSite1Sif(AktMoznost)
            ElseIf AktMoznost = "a-truncatelog" Then
                TruncateLog(AktMoznost)
            ElseIf AktMoznost = "a-pregorged" Then
                PregOrged(AktMoznost)
            ElseIf AktMoznost = "a-privorgtip" Then
                PostaviPrivOrgTip(AktMoznost)
            ElseIf AktMoznost = "a-kor_po_grupi" Then
                PregGrKor(AktMoznost)
            ElseIf AktMoznost = "a-priv-koncept" Then
                PrivKoncept(AktMoznost)
            ElseIf AktMoznost = "a-arhviddokum" Then
                ArhVidDokum(AktMoznost)
            ElseIf AktMoznost = "a-sostdok" Then
                ArhSostDok(AktMoznost)
            ElseIf AktMoznost = "a-delovodnik" Then
                ArhDelovodnik(AktMoznost)
            ElseIf AktMoznost = "a-knigapodvid" Then
                ArhKnigaPodVid(AktMoznost)
            ElseIf AktMoznost = "a-rabotnici" Then
                ArhRabotnik(AktMoznost)
            ElseIf AktMoznost = "a-arhdefpotpis" Then
                ArhDefPotpis(AktMoznost)
            ElseIf AktMoznost = "a-arhpodviddok" Then
                ArhPodVidDok(AktMoznost)
            ElseIf AktMoznost = "a-arhdokumenti" Then
                ArhDokumenti(AktMoznost)
            ElseIf AktMoznost = "a-konfigizm" Then
                ObrKonfigIzm(AktMoznost)
            ElseIf AktMoznost = "a-pregarhpodviddok" Then
                PregArhPodVidDok(AktMoznost)
            ElseIf AktMoznost = "a-pregarhsostdok" Then
                PregArhSostDokum(AktMoznost)
            ElseIf AktMoznost = "a-pregarhdefpotpis" Then
                PregArhDefPotpis(AktMoznost)
            ElseIf AktMoznost = "a-pregrabotnik" Then
                PregRabotnik(AktMoznost)
            ElseIf AktMoznost = "a-promdelovgod" Then
                PromDelovGod(AktMoznost)
            ElseIf AktMoznost = "a-knigaviddok" Then
                ' a-knigaviddok is routed to PregArhVidDok, which opens PodgKnigaVidDok rather
                ' than a PodgBezParam list like PregArhVidDokum does.
                PregArhVidDok(AktMoznost)
            ElseIf AktMoznost = "a-konfarhdozvbr" Then
                KonfArhDozvBr(AktMoznost)
            ElseIf AktMoznost = "a-novaverzija" Then
                NovaVerzija(AktMoznost)
            ElseIf AktMoznost = "a-konfarhdok" Then
                KonfArhDok(AktMoznost)
            ElseIf AktMoznost = "a-polniarhsodok" Then
                PopolniDokOdCFMA(AktMoznost)
            ElseIf AktMoznost = "a-popravivlizl" Then
                PopraviVlIzl(AktMoznost)
            End If
        Catch ex As Exception
            ' Any exception from a helper is shown to the user in a message box and is not
            ' rethrown. Each helper assigns PoslForm only after Show, so a failing helper leaves
            ' PoslForm as Nothing.
            MessageBox.Show(ex.Message)
        End Try

        Return PoslForm
    End Function

    Private Shared Sub ZaNas(ByVal AktMoznost As String)
        ' Modal helpers like this one block until the dialog closes and then dispose it, because a
        ' form shown with ShowDialog is not disposed when it is closed; they never set PoslForm.
        Dim oFormAbout As New frmAbout
        oFormAbout.ShowDialog()
        oFormAbout.Dispose()
    End Sub
    Private Shared Sub SmeniPwd()
        Dim oForm As New PromLozinka
        oForm.ShowDialog()
        oForm.Dispose()
    End Sub
    Private Shared Sub PostaviPrivOrgTip(ByVal AktMoznost As String)
        Dim oBaza As New BazaPrivOrgTip
        Dim oMask As New MaskPrivOrgTip(oBaza, AktMoznost)
        ' Pattern shared by the Mask helpers: a fresh data object is passed to the form together
        ' with the menu key, and the form becomes an MDI child of oForm. Show returns at once, so
        ' the caller gets the open window through PoslForm.
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub Komint(ByVal AktMoznost As String)
        Dim oBaza As New BazaKomint
        Dim oMask As New MaskKomint(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub PregKomint(ByVal AktMoznost As String)
        ' The first argument to PodgBezParam is the only thing that differs between the helpers
        ' that use it (Komint, OrgEd, ArhVidDokum, ArhPodVidDok, ArhSostDok, ArhDefPotpis,
        ' Rabotnik); the menu key is passed along as well.
        Dim oPreg As New PodgBezParam("Komint", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub

    Private Shared Sub LogOffOn(ByVal AktMoznost As String)
        ' Qualified with modPrv so the call resolves to the module routine rather than to this
        ' same-named sub. The menu key is not passed on and no form is returned.
        modPrv.LogOffOn()
    End Sub

    Private Shared Sub PopraviVlIzl(ByVal AktMoznost As String)
        ' Obr helpers build their form from the menu key alone, with no separate data object, and
        ' otherwise open it as an MDI child the same way the Mask helpers do.
        Dim oObr As New ObrPopraviVlIzl(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub
    Private Shared Sub OrgEd(ByVal AktMoznost As String)
        Dim oBaza As New BazaOrgEd
        Dim oMask As New MaskOrgEd(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub BackupBaza(ByVal AktMoznost As String)
        Dim oObr As New ObrBackupBaza(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr

    End Sub
    Private Shared Sub TekOpc()
        ' The options dialog, like the password dialog, is modal and takes no menu key.
        Dim oFormPromTekOpcii As New PromTekOpcii
        oFormPromTekOpcii.ShowDialog()
        oFormPromTekOpcii.Dispose()
    End Sub 'TekOpc
    Private Shared Sub PolniSite1Sif(ByVal AktMoznost As String)
        Dim oObr As New ObrPolniSite1Sif(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub 'PolniSite1Sif
    Private Shared Sub TruncateLog(ByVal AktMoznost As String)
        Dim oObr As New ObrTruncateLog(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub 'TruncateLog
    Private Shared Sub PregOrged(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("OrgEd", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub 'PregOrged
    Private Shared Sub PregGrKor(ByVal AktMoznost As String)
        Dim oPodg As New PodgPrGrOrgEd(AktMoznost)
        ' KojPreg is set to "Kor" before Show, so the value is already in place when the form is
        ' first displayed; apart from that, PodgPrGrOrgEd is built from the menu key only.
        oPodg.KojPreg = "Kor"
        oPodg.MdiParent = oForm
        oPodg.Show()
        PoslForm = oPodg
    End Sub

    'Sifrar na privilegii za koncepti
    Private Shared Sub PrivKoncept(ByVal AktMoznost As String)
        Dim oBazaPrivKoncept As New BazaPrivKoncept
        Dim oMaskPrivKoncept As New MaskPrivKoncept(oBazaPrivKoncept, AktMoznost)
        oMaskPrivKoncept.MdiParent = oForm
        oMaskPrivKoncept.Show()
        PoslForm = oMaskPrivKoncept
    End Sub

    Private Shared Sub ArhVidDokum(ByVal AktMoznost As String)
        Dim oBazaArhVidDokum As New BazaArhVidDokum
        Dim oMaskArhVidDokum As New MaskArhVidDokum(oBazaArhVidDokum, AktMoznost)
        oMaskArhVidDokum.MdiParent = oForm
        oMaskArhVidDokum.Show()
        PoslForm = oMaskArhVidDokum

    End Sub

    Private Shared Sub ArhSostDok(ByVal AktMoznost As String)
        Dim oBazaArhSostDokum As New BazaArhSostDokum
        Dim oMaskArhSostDokum As New MaskArhSostDokum(oBazaArhSostDokum, AktMoznost)
        oMaskArhSostDokum.MdiParent = oForm
        oMaskArhSostDokum.Show()
        PoslForm = oMaskArhSostDokum
    End Sub

    Private Shared Sub ArhDelovodnik(ByVal AktMoznost As String)
        Dim oPodgArh As New PodgDelovodnik(AktMoznost)
        oPodgArh.MdiParent = oForm
        oPodgArh.Show()
        PoslForm = oPodgArh
    End Sub

    Private Shared Sub ArhKnigaPodVid(ByVal AktMoznost As String)
        Dim oPodg As New PodgKnigaPodVid(AktMoznost)
        oPodg.MdiParent = oForm
        oPodg.Show()
        PoslForm = oPodg
    End Sub


    Private Shared Sub ArhRabotnik(ByVal AktMoznost As String)
        Dim oBazaRab As New BazaRabotnik
        Dim oMaskRab As New MaskRabotnik(oBazaRab, AktMoznost)
        oMaskRab.MdiParent = oForm
        oMaskRab.Show()
        PoslForm = oMaskRab
    End Sub

    Private Shared Sub ArhDefPotpis(ByVal AktMoznost As String)
        Dim oBaza As New BazaArhDefPotpis
        Dim oMask As New MaskArhDefPotpis(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub
    Private Shared Sub ArhPodVidDok(ByVal AktMoznost As String)
        Dim oBaza As New BazaArhPodVidDok
        Dim oMask As New MaskArhPodVidDok(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub ArhDokumenti(ByVal AktMoznost As String)
        Dim oBaza As New BazaArhDokumenti
        Dim oMask As New MaskArhDokumenti(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub 'ArhDokument

    Private Shared Sub ObrKonfigIzm(ByVal AktMoznost As String)
        Dim oObr As New ObrKonfigIzm(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub

    Private Shared Sub PregArhVidDokum(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("ArhVidDokum", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub 'PregArhVidDokum
    Private Shared Sub PregArhPodVidDok(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("ArhPodVidDok", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub
    Private Shared Sub PregArhSostDokum(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("ArhSostDok", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg

    End Sub
    Private Shared Sub PregArhDefPotpis(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("ArhDefPotpis", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub
    Private Shared Sub PregRabotnik(ByVal AktMoznost As String)
        Dim oPreg As New PodgBezParam("Rabotnik", AktMoznost)
        oPreg.MdiParent = oForm
        oPreg.Show()
        PoslForm = oPreg
    End Sub
    Private Shared Sub PostaviPrivilegii(ByVal AktMoznost As String)

        Dim oBaza As New BazaPriv
        Dim oFormMask As New MaskPriv(oBaza, AktMoznost)
        oFormMask.MdiParent = oForm
        oFormMask.Show()
        PoslForm = oFormMask
    End Sub
    Private Shared Sub PromDelovGod(ByVal AktMoznost As String)
        Dim oObr As New ObrPromDelovGod(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub
    Private Shared Sub PregArhVidDok(ByVal AktMoznost As String)
        Dim oKniga As New PodgKnigaVidDok(AktMoznost)
        oKniga.MdiParent = oForm
        oKniga.Show()
        PoslForm = oKniga
    End Sub

    Private Shared Sub KonfArhDozvBr(ByVal AktMoznost As String)
        Dim oBaza As New BazaKonfArhDozvBr
        Dim oMask As New MaskKonfArhDozvBr(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub NovaVerzija(ByVal AktMoznost As String)
        ' Shown modally and without an MDI parent, so the IsDisposed check below runs only after
        ' this dialog has closed and been disposed. When End runs, the process stops at once and
        ' MeniAkt never returns.
        Dim oObr As New ObrNovaVerzija(AktMoznost)
        oObr.ShowDialog()
        oObr.Dispose()
        ' Po Application.Restart glavniot prozorec e zatvoren, no pod Mono programata ne zavrsuva sama.
        If oForm.IsDisposed Then End
    End Sub
    Private Shared Sub KonfArhDok(ByVal AktMoznost As String)
        ' The data object and form used here are BazaKonfArhDokAvt and MaskKonfArhDokAvt, whose
        ' names do not match the helper's name.
        Dim oBaza As New BazaKonfArhDokAvt
        Dim oMask As New MaskKonfArhDokAvt(oBaza, AktMoznost)
        oMask.MdiParent = oForm
        oMask.Show()
        PoslForm = oMask
    End Sub

    Private Shared Sub PopolniDokOdCFMA(ByVal AktMoznost As String)
        ' Reached through the a-polniarhsodok key. Although the helper is named PopolniDokOdCFMA,
        ' it opens ObrPolniArhDokrVrski as an MDI child.
        Dim oObr As New ObrPolniArhDokrVrski(AktMoznost)
        oObr.MdiParent = oForm
        oObr.Show()
        PoslForm = oObr
    End Sub

End Class
