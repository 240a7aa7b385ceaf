Partial Class ObrPolniArhDokrVrski
    Inherits wArhiva5.ObrOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblDatumOD As New System.Windows.Forms.Label
    Private lblDatumDO As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblSifNal As New System.Windows.Forms.Label
    Private lblImeNal As New System.Windows.Forms.Label
    Private lblSifGrOe As New System.Windows.Forms.Label
    Private lblImeGrOe As New System.Windows.Forms.Label
    Private lblDelovGod As New System.Windows.Forms.Label
    Private WithEvents txtDatumOd As New wArhiva5.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDO As New wArhiva5.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDelovGod As New wArhiva5.StrTextBox(4, "", False, GreskaProv)
    Private WithEvents txtSifGrOe As New wArhiva5.TugaSifra("GrOrg", 6, lblImeGrOe, True, GreskaProv)
    Private WithEvents txtSifDok As New wArhiva5.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifNal As New wArhiva5.TugaSifra("TipNal", 3, lblImeNal, GreskaProv)

    Private lblSif_PodVidDok As New System.Windows.Forms.Label
    Private lblImePodVidDok As New System.Windows.Forms.Label
    Private WithEvents txtSif_PodVidDok As New wArhiva5.TugaSifra("ArhPodVidDok", 4, lblImePodVidDok, GreskaProv)
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeSifra_OE As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New wArhiva5.TugaSifra("OrgEd", 6, lblImeSifra_OE, GreskaProv)
    Private lblArhBroj As New System.Windows.Forms.Label
    Private WithEvents txtArhBroj As New wArhiva5.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

End Class
