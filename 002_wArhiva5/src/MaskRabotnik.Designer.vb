Partial Class MaskRabotnik
	Inherits MaskOpst

#Region " Windows Form Designer generated code "

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		'
		'MaskRabotnik
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskRabotnik"

	End Sub

#End Region

	Private GreskaProv As New ErrorProvider

	Private lblSifra As New Label
	Private lblIme As New Label
	Private lblDodIme As New Label
	Private lblSifra_Oe As New Label
	Private lblSif_Opst_Rab As New Label
	Private lblSif_Opst_Zivee As New Label
	Private lblMat_Br As New Label
	Private lblReg_Br As New Label
	Private lblDali_Danok As New Label
	Private lblRabMesto As New Label
	Private lblSmeni_Rab As New Label
	Private lblNacin_Ispl As New Label
	Private lblSif_Banka As New Label
	Private lblRab_Smetka As New Label
	Private lblInvalid As New Label
	Private lblBr_Boda As New Label
	Private lblKoef_Sloz As New Label
	Private lblStaz_PrMes As New Label
	Private lblStaz_PrGod As New Label
	Private lblSifra_Firma As New Label
	Private lblDodSifra_Firma As New Label
	Private lblDodClenVtorPenzStolb As New Label
	Private lblPov_Smetka As New Label
	Private lblPol As New Label
	Private lblDodPol As New Label
	Private lblVid_Staz As New Label
	Private lblProc_0047 As New Label
	Private lblProc_BenStaz As New Label
	Private lblDog_brutoplata As New Label
	Private lblDatumRag As New Label
	Private lblMestoRag As New Label
	Private lblSif_Progr As New Label
	Private lblSif_RabMesto As New Label
	Private lblSif_StrSprema As New Label
	Private lblSif_Obraz As New Label
	Private lblSif_StsrabMesto As New Label
	Private lblAdresa As New Label
	Private lblAdresa2 As New Label
	Private lblTelefon_Doma As New Label
	Private lblTelefon_Mob As New Label
	Private lblemail_adr As New Label
	Private lblBr_Obleka As New Label
	Private lblBr_Cevli As New Label
	Private lblBr_Kapa As New Label
	Private lblBr_Dogovor_Rab As New Label
	Private lblBracen_Sts As New Label
	Private lblKrvna_Grupa As New Label
	Private lblBracenSts As New Label
	Private lblBr_ZdrLeg As New Label
	Private lblDodDaliDanok As New Label
	Private lblDodSmeni_Rab As New Label
	Private lblDodNacin_Ispl As New Label
	Private lblDodInvalid As New Label
	Private lblId_Card As New Label

	Private WithEvents lstSifra_Oe As New OpstTugaComboBox("OrgEd", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSifraOper As New OpstTugaComboBox("Operatori", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_Opst_Zivee As New OpstTugaComboBox("Opstini", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_Progr As New OpstTugaComboBox("Programi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_RabMesto As New OpstTugaComboBox("RabMesta", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_StrSprema As New OpstTugaComboBox("StrSprema", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_Obraz As New OpstTugaComboBox("Obrazovanie", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents lstSif_StsRabMesto As New OpstTugaComboBox("StsRabMesto", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

	Private WithEvents txtAdresa As New StrTextBox(30, "", True, GreskaProv)
	Private WithEvents txtAdresa2 As New StrTextBox(30, "", True, GreskaProv)
	Private WithEvents txtTelefon_Doma As New StrTextBox(20, "", True, GreskaProv)
	Private WithEvents txtTelefon_Mob As New StrTextBox(20, "", True, GreskaProv)
	Private WithEvents txtemail_adr As New StrTextBox(30, "", True, GreskaProv)
	Private WithEvents txtBr_Obleka As New StrTextBox(5, "", True, GreskaProv)
	Private WithEvents txtBr_Cevli As New StrTextBox(5, "", True, GreskaProv)
	Private WithEvents txtBr_Kapa As New StrTextBox(5, "", True, GreskaProv)
	Private WithEvents txtBr_Dogovor_Rab As New StrTextBox(20, "", True, GreskaProv)
	Private WithEvents txtBracen_Sts As New StrTextBox(1, "123", True, GreskaProv)
	Private WithEvents txtKrvna_Grupa As New StrTextBox(5, "", True, GreskaProv)
	Private WithEvents txtDatumRag As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents txtMestoRag As New StrTextBox(50, "", True, GreskaProv)
	Private WithEvents txtMat_Br As New StrTextBox(13, "", True, GreskaProv)
	Private WithEvents txtReg_Br As New StrTextBox(10, "", True, GreskaProv)
	Private WithEvents txtDali_Danok As New StrTextBox(1, "ZBD", True, GreskaProv)
	Private WithEvents txtRabMesto As New StrTextBox(15, "", True, GreskaProv)
	Private WithEvents txtSmeni_Rab As New StrTextBox(1, "54321 ", True, GreskaProv)
	Private WithEvents txtNacin_Ispl As New StrTextBox(1, "54321 ", True, GreskaProv)
	Private WithEvents txtRab_Smetka As New StrTextBox(25, "", True, GreskaProv)
	Private WithEvents txtDog_brutoplata As New NumTextBox
	Private WithEvents txtInvalid As New StrTextBox(1, "DN", True, GreskaProv)
	Private WithEvents txtBr_Boda As New NumTextBox
	Private WithEvents txtStaz_PrMes As New NumTextBox
	Private WithEvents txtStaz_PrGod As New NumTextBox
	Private WithEvents txtMes_Prom_Staz As New NumTextBox
	Private WithEvents txtKoef_Sloz As New NumTextBox
	Private WithEvents txtBr_ZdrLeg As New StrTextBox(12, "", True, GreskaProv)
	Private WithEvents txtSifra_Firma As New TugaSifra("Firmi", 4, lblDodSifra_Firma, GreskaProv)
	Private WithEvents txtPov_Smetka As New OpstTextBox
	Private WithEvents txtPol As New OpstTextBox
	Private WithEvents txtVid_Staz As New StrTextBox(4, "", True, Nothing)
	Private WithEvents txtProc_0047 As New NumTextBox
	Private WithEvents txtProc_BenStaz As New NumTextBox
	Private WithEvents lstSif_Banka As New OpstTugaComboBox("Banki", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
	Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
	Private WithEvents txtId_Card As New StrTextBox(10, "", True, Nothing)
	Private grboxOsn As New GroupBox
	Private grboxDrugo As New GroupBox
	Private grboxTreto As New GroupBox
	Private grboxDodatno1 As New GroupBox
	Private grboxDodatno2 As New GroupBox
	Private grboxDodatno3 As New GroupBox
	Private grboxDodatno4 As New GroupBox
	Private WithEvents txtSifra As Kluc
	Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
	Private WithEvents MojTabVtor As New OpstEdenTabPage("")
	Private WithEvents pboxSlika As New PictureBox
	Private WithEvents DesnoMeniSlika As New ContextMenu

End Class
