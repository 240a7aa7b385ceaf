Partial Class MaskArhDokumenti
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider
    'Pole
    Private lblDelovGod As New Label
    Private WithEvents txtDelovGod As New StrTextBox(4, "", False, GreskaProv)

    'Pole
    Private lblArhBroj As New Label
    Private WithEvents txtArhBroj As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

    'Pole
    Private lblPodBroevi As New Label
    Private WithEvents txtPodBroevi As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

    'Pole
    Private lblPredmet As New Label
    Private WithEvents txtPredmet As New OpstTextBox

    'Pole
    Private lblDatumDok As New Label
    Private WithEvents txtDatumDok As New DatumTextBox

    'Pole
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)

    'Pole
    Private lblImeLice As New Label
    Private WithEvents txtImeLice As New OpstTextBox

    'Pole
    Private lblBrojDok As New Label
    Private WithEvents txtBrojDok As New OpstTextBox

    'Pole
    Private lblSifra_Oe As New Label
    Private lblImeOrg As New Label
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 6, lblImeOrg, Nothing, True)

    'Pole
    Private lblDatumArh As New Label
    Private WithEvents txtDatumArh As New DatumTextBox

    'Pole
    Private lblSif_PodVidDok As New Label
    Private lblImePodVidDok As New Label
    Private WithEvents txtSif_PodVidDok As New TugaSifra("ArhPodVidDok", 4, lblImePodVidDok, GreskaProv)

    'Pole
    Private lblBr_ListaDok As New Label
    Private WithEvents txtBr_ListaDok As New NumTextBox

    'Pole
    Private lblIznos As New Label
    Private WithEvents txtIznos_Dok As New NumTextBox

    'Pole
    Private lblSif_SostDok As New Label
    Private lblImeSostDok As New Label
    Private WithEvents txtSif_SostDok As New TugaSifra("ArhSostDok", 6, lblImeSostDok, Nothing)

    Private lblPatekaDok As New Label
    Private WithEvents txtPatekaDok As New OpstTextBox

    Private WithEvents cmdBrowse As New System.Windows.Forms.Button

    Private lblTraenDok As New Label
    Private lblDodTraenDok As New Label
    Private WithEvents txtTraenDok As New StrTextBox(1, "DN", False, GreskaProv)

    Dim grboxOsn As New GroupBox
    Dim grBoxVtor As New GroupBox

    Private WithEvents pboxSlika As New System.Windows.Forms.PictureBox
    Private WithEvents DesnoMeniSlika As New ContextMenu   'contextMenu asociran so PictureBox-ot
    Private WithEvents DesnoMeniBrowser As New ContextMenu   'contextMenu asociran so WebBrowser-ot
    'Pole
    Private lblVaznost_Dok As New Label
    Private WithEvents txtVaznost_Dok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents wbDokumenti As New System.Windows.Forms.WebBrowser
    Private WithEvents wbNazad As New System.Windows.Forms.Button
    Private WithEvents wbNapred As New System.Windows.Forms.Button
    Private WithEvents wbPostavi As New System.Windows.Forms.Button
    Private WithEvents wbBrisi As New System.Windows.Forms.Button
    Private WithEvents wbSpusti As New System.Windows.Forms.Button
    Private WithEvents wbZoom As New System.Windows.Forms.Button

    Private lblImeDok As New System.Windows.Forms.Label

    Private WithEvents lsvStavkiCFMA As NasLstEd             'Control
    Private WithEvents txtListaSifra_Oe As New NumTextBox         'Kolona
    Private WithEvents txtListaSifra_Dok As New NumTextBox        'Kolona
    Private WithEvents txtListaBroj_Dok As New NumTextBox         'Kolona
    Private WithEvents txtListaSifra_Nal As New NumTextBox        'Kolona
    Private WithEvents txtListaBroj_Nal As New NumTextBox         'Kolona
    Private txtDatumNalog As New wArhiva5.OpstTextBox             'Kolona

    Private lblOpisArhCfma As New Label                     'Prasanje
    Private WithEvents cmdDajListaCFMA As Button
    Private pnlArhivaSoCFMA As New Panel
    Private WithEvents wbPrikazi As New System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer. 
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskArhDokumenti
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(874, 365)
        Me.Name = "MaskArhDokumenti"

    End Sub

End Class
