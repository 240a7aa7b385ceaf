' Edits one BazaRabotnik record on a form. The constructor hands the object to the base form and
' builds the key control. NacrtajEkran lays out the main group of fields, and DrugoLoad checks
' once whether the Firmi table holds any rows. Data moves both ways through the shared MoiRabotnik
' field: its DodeliOdObj event runs MoiRabotnik_DodeliOdObj, which copies the object's properties
' into the controls, and each control's Validated handler copies the edited value back into the
' matching property. OdPocetok resets the object and then repaints the controls by calling that
' same handler directly.
Imports System.Data.SqlClient

Public Class MaskRabotnik

#Region " Instanca "
#Region " Properties "
	''' <summary>
	''' Declared WithEvents so the Handles clause on MoiRabotnik_DodeliOdObj is attached as soon as
	''' the constructor assigns this field. It is the same instance that is passed to the base
	''' constructor.
	''' </summary>
	Private WithEvents MoiRabotnik As BazaRabotnik
#End Region
#Region " Konstruktor "
	Public Sub New(ByVal LokObj As BazaRabotnik, ByVal AktMoznost As String)
		' MyBase.New must be the first statement. The field initializers, including
		' bSlikaRabPodigni, run right after it, so the parameter has already been read by the time
		' the test below looks at it.
		MyBase.New(LokObj, AktMoznost)

		InitializeComponent()

		MoiRabotnik = LokObj : MoiRabotnik.ImeTugaSifra = True
		' txtSifra is replaced by a new Kluc built from the table name, the value 4, the shared
		' object and the four navigation buttons. From here on, the form works through this
		' instance rather than the one InitializeComponent created.
		txtSifra = New Kluc("Rabotnik", 4, MoiRabotnik, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
		' Only the exact string "D" sets DigniSlikaDali. Any other value, including a lower-case
		' "d", leaves the property as the object already holds it.
		If bSlikaRabPodigni = "D" Then MoiRabotnik.DigniSlikaDali = True

	End Sub
#End Region
#End Region

#Region " Dizajner"
	''' <summary>
	''' Set once in DrugoLoad and read by the txtSifra_Firma handler to decide whether focus is
	''' pulled back to that box.
	''' </summary>
	Private bImaFirmi As Boolean = False
	''' <summary>
	''' Read once per form instance, when the field initializers run.
	''' </summary>
	Private bSlikaRabPodigni As String = TekParam.ZemiStr("SlikaRabPodigni")

	''' <summary>
	''' Adds six fields, each with its label, to grboxOsn and then closes the group with 624. The
	''' other controls filled by MoiRabotnik_DodeliOdObj are not placed by this method.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-rab", 625, "Tahoma", 9)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPole("m-sifrab", 6, lblSifra, txtSifra)
		DodPole("m-imerab", 22, lblIme, txtIme)
		DodPole("m-adresa", 22, lblAdresa, txtAdresa)
		DodPole("m-teldoma", 12, lblTelefon_Doma, txtTelefon_Doma)
		DodPole("m-telmob", 12, lblTelefon_Mob, txtTelefon_Mob)
		DodPole("m-email", 20, lblemail_adr, txtemail_adr)
		ZavrsiGroup(624)

	End Sub

	''' <summary>
	''' Runs on load. It puts focus on the key control and gives that control a reference back to
	''' this form.
	''' </summary>
	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra

		txtSifra.VoForma = Me
		' The Firmi check runs only here, so rows added to Firmi while the form is open are not
		' seen until it is loaded again.
		bImaFirmi = ProveriFirmi()
	End Sub

	''' <summary>
	''' The order matters: the object is reset first, and only then are the controls refilled from
	''' it, so they show the reset values rather than the old record.
	''' </summary>
	Protected Overrides Sub OdPocetok()

		MoiRabotnik.Odnovo()
		pboxSlika.Image = Nothing
		' Calls the event handler directly so the controls are refreshed right after Odnovo.
		MoiRabotnik_DodeliOdObj()
		' Focus moves to the key control only when that control can take it, that is, when it is
		' both visible and enabled.
		If txtSifra.Visible = True And txtSifra.Enabled = True Then Me.ActiveControl = txtSifra
		lblDodSifra_Firma.Text = ""

	End Sub

	''' <summary>
	''' Adds no checks of its own and always reports success.
	''' </summary>
	Protected Overrides Function DrugoProveriAkc() As Boolean
		Return True
	End Function

	''' <summary>
	''' Copies every shown property into its control. Each list control gets both the code and the
	''' name through NajdiPrikazi. Numeric properties pass through Konv.ObjVoStr so the text boxes
	''' receive strings.
	''' </summary>
	Private Sub MoiRabotnik_DodeliOdObj() Handles MoiRabotnik.DodeliOdObj
		With MoiRabotnik
			txtSifra.Text = .Sifra_Rab

			txtIme.Text = .ImeRab
			lstSifra_Oe.NajdiPrikazi(.Sifra_Oe, .ImeOrg)
			lstSifraOper.NajdiPrikazi(.Sifraoper, .ImeOper)
			lstSif_Opst_Zivee.NajdiPrikazi(.Sif_Opst_Zivee, .ImeOpstZivee)
			lstSif_Progr.NajdiPrikazi(.Sif_Progr, .ImeProgr)
			lstSif_RabMesto.NajdiPrikazi(.Sif_RabMesto, .ImeRabMesto)
			lstSif_StrSprema.NajdiPrikazi(.Sif_StrSprema, .ImeStrSprema)
			lstSif_Obraz.NajdiPrikazi(.Sif_Obraz, .ImeObraz)
			lstSif_StsRabMesto.NajdiPrikazi(.Sif_StsRabMesto, .ImeStsRabMesto)
			txtAdresa.Text = .Adresa
			txtAdresa2.Text = .Adresa2
			txtTelefon_Doma.Text = .Telefon_Doma
			txtTelefon_Mob.Text = .Telefon_Mob
			txtBr_Obleka.Text = .Br_Obleka
			txtBr_Cevli.Text = .Br_Cevli
			txtBr_Kapa.Text = .Br_Kapa
			txtBr_Dogovor_Rab.Text = .Br_Dogovor_Rab
			txtBracen_Sts.Text = .Bracen_Sts
			txtKrvna_Grupa.Text = .Krvna_Grupa
			txtemail_adr.Text = .email_Adr
			txtDatumRag.Value = .DatumRag
			txtMestoRag.Text = .MestoRag
			txtMat_Br.Text = .Mat_Br
			txtReg_Br.Text = .Reg_Br
			txtDali_Danok.Text = .Dali_Danok
			txtRabMesto.Text = .RabMesto
			txtSmeni_Rab.Text = .Smeni_Rab
			txtNacin_Ispl.Text = .Nacin_Ispl
			txtRab_Smetka.Text = .Rab_Smetka
			txtInvalid.Text = .Invalid
			txtBr_Boda.Text = Konv.ObjVoStr(.Br_Boda)
			' Staz_Vk goes to the months box only when StazVoMeseci is exactly "D", and to the
			' years box otherwise. The box not chosen keeps whatever text it had before.
			If TekParam.StazVoMeseci = "D" Then
				txtStaz_PrMes.Text = Konv.ObjVoStr(.Staz_Vk)
			Else
				txtStaz_PrGod.Text = Konv.ObjVoStr(.Staz_Vk)
			End If
			txtKoef_Sloz.Text = Konv.ObjVoStr(.Koef_Sloz)
			lstSif_Banka.NajdiPrikazi(.Sif_Banka, .ImeBanka)
			txtSifra_Firma.Text = .Sifra_Firma
			txtPov_Smetka.Text = .Pov_Smetka
			txtPol.Text = .Pol
			txtVid_Staz.Text = .Vid_Staz


			txtProc_0047.Text = Konv.ObjVoStr(.Proc_0047)
			txtProc_BenStaz.Text = Konv.ObjVoStr(.Proc_BenStaz)
			txtDog_brutoplata.Text = Konv.ObjVoStr(.Dog_brutoplata)
			txtBr_ZdrLeg.Text = Konv.ObjVoStr(.Br_ZdrLeg)
			txtId_Card.Text = Konv.ObjVoStr(.IdCard)

		End With
	End Sub

	''' <summary>
	''' Each Validated handler copies one control back into its property. It runs only after focus
	''' leaves the control and validation succeeds, so a value still being typed has not yet reached
	''' the object.
	''' </summary>
	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		MoiRabotnik.ImeRab = txtIme.Text
	End Sub

	Private Sub txtMat_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMat_Br.Validated
		MoiRabotnik.Mat_Br = txtMat_Br.Text
	End Sub

	Private Sub txtReg_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReg_Br.Validated
		MoiRabotnik.Reg_Br = txtReg_Br.Text
	End Sub

	Private Sub txtDali_Danok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDali_Danok.Validated
		MoiRabotnik.Dali_Danok = txtDali_Danok.Text
	End Sub

	Private Sub txtRabMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabMesto.Validated
		MoiRabotnik.RabMesto = txtRabMesto.Text
	End Sub

	Private Sub txtSmeni_Rab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmeni_Rab.Validated
		MoiRabotnik.Smeni_Rab = txtSmeni_Rab.Text
	End Sub

	Private Sub txtNacin_Ispl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNacin_Ispl.Validated
		MoiRabotnik.Nacin_Ispl = txtNacin_Ispl.Text
	End Sub

	Private Sub txtRab_Smetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRab_Smetka.Validated
		MoiRabotnik.Rab_Smetka = txtRab_Smetka.Text
	End Sub

	Private Sub txtInvalid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInvalid.Validated
		MoiRabotnik.Invalid = txtInvalid.Text
	End Sub

	Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
		MoiRabotnik.Adresa = txtAdresa.Text
	End Sub

	Private Sub txtAdresa2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa2.Validated
		MoiRabotnik.Adresa2 = txtAdresa2.Text
	End Sub

	Private Sub txtTelefon_Doma_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon_Doma.Validated
		MoiRabotnik.Telefon_Doma = txtTelefon_Doma.Text
	End Sub

	Private Sub txtTelefon_Mob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon_Mob.Validated
		MoiRabotnik.Telefon_Mob = txtTelefon_Mob.Text
	End Sub

	Private Sub txtemail_adr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtemail_adr.Validated
		MoiRabotnik.email_Adr = txtemail_adr.Text
	End Sub

	Private Sub txtBr_Obleka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Obleka.Validated
		MoiRabotnik.Br_Obleka = txtBr_Obleka.Text
	End Sub

	Private Sub txtBr_Cevli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Cevli.Validated
		MoiRabotnik.Br_Cevli = txtBr_Cevli.Text
	End Sub

	Private Sub txtBr_Kapa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Kapa.Validated
		MoiRabotnik.Br_Kapa = txtBr_Kapa.Text
	End Sub

	Private Sub txtBr_Dogovor_Rab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Dogovor_Rab.Validated
		MoiRabotnik.Br_Dogovor_Rab = txtBr_Dogovor_Rab.Text
	End Sub

	Private Sub txtBracen_Sts_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBracen_Sts.Validated
		MoiRabotnik.Bracen_Sts = txtBracen_Sts.Text
	End Sub

	Private Sub txtKrvna_Grupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrvna_Grupa.Validated
		MoiRabotnik.Krvna_Grupa = txtKrvna_Grupa.Text
	End Sub

	''' <summary>
	''' The list handlers store only the code returned by SelektiranaSifra. The name shown beside it
	''' is never written back.
	''' </summary>
	Private Sub lstSif_Progr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_Progr.Validated
        MoiRabotnik.Sif_Progr = lstSif_Progr.SelektiranaSifra()
    End Sub

	Private Sub lstSif_RabMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_RabMesto.Validated
        MoiRabotnik.Sif_RabMesto = lstSif_RabMesto.SelektiranaSifra()
    End Sub

	Private Sub lstSif_StrSprema_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_StrSprema.Validated
        MoiRabotnik.Sif_StrSprema = lstSif_StrSprema.SelektiranaSifra()
    End Sub

	Private Sub lstSif_Obraz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_Obraz.Validated
        MoiRabotnik.Sif_Obraz = lstSif_Obraz.SelektiranaSifra()
    End Sub

	Private Sub lstSif_StsRabMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_StsRabMesto.Validated
        MoiRabotnik.Sif_StsRabMesto = lstSif_StsRabMesto.SelektiranaSifra()
    End Sub

    Private Sub lstSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifra_Oe.Validated
        MoiRabotnik.Sifra_Oe = lstSifra_Oe.SelektiranaSifra()
    End Sub

    Private Sub lstSifraOper_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifraOper.Validated
        MoiRabotnik.Sifraoper = lstSifraOper.SelektiranaSifra()
    End Sub

    Private Sub lstSif_Opst_Zivee_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_Opst_Zivee.Validated
        MoiRabotnik.Sif_Opst_Zivee = lstSif_Opst_Zivee.SelektiranaSifra()
    End Sub

    Private Sub lstSif_Banka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSif_Banka.Validated
        MoiRabotnik.Sif_Banka = lstSif_Banka.SelektiranaSifra()
    End Sub

    Private Sub txtBr_Boda_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Boda.Validated
        ' ObjVoDec turns the text into a Decimal. Unlike the percentage fields further down, the
        ' box text is not rewritten here.
        MoiRabotnik.Br_Boda = Konv.ObjVoDec(txtBr_Boda.Text)
    End Sub

    Private Sub txtDog_brutoplata_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDog_brutoplata.Validated
        MoiRabotnik.Dog_brutoplata = Konv.ObjVoDec(txtDog_brutoplata.Text)
    End Sub

    Private Sub txtKoef_Sloz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoef_Sloz.Validated
        MoiRabotnik.Koef_Sloz = Konv.ObjVoDec(txtKoef_Sloz.Text)
    End Sub

    Private Sub txtStaz_PrGod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStaz_PrGod.Validated
        ' Both length-of-service boxes write the same Staz_Vk through ObjVoInt, so whichever box
        ' was validated last sets the value.
        MoiRabotnik.Staz_Vk = Konv.ObjVoInt(txtStaz_PrGod.Text)
    End Sub

    Private Sub txtStaz_PrMes_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStaz_PrMes.Validated
        MoiRabotnik.Staz_Vk = Konv.ObjVoInt(txtStaz_PrMes.Text)
    End Sub

    Private Sub txtBr_ZdrLeg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_ZdrLeg.Validated
        MoiRabotnik.Br_ZdrLeg = Konv.ObjVoStr(txtBr_ZdrLeg.Text)
    End Sub

	Private Sub txtDatumRag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumRag.Validated
		MoiRabotnik.DatumRag = txtDatumRag.Value
	End Sub

	Private Sub txtMestoRag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMestoRag.Validated
		MoiRabotnik.MestoRag = txtMestoRag.Text
	End Sub

	Protected Overrides Function DefMeniLevo() As String()
		' Supplies six menu keys to the base form, in this order.
		Return New String() {"a-osnsred", "a-Rabotnik", "a-makrolok", "a-mikrolok", "a-amorgrp", "a-porastcenist"}
	End Function

	''' <summary>
	''' A blank or whitespace-only entry shows a message and leaves the object's previous
	''' Sifra_Firma in place. Focus is forced back to the box only when Firmi has at least one row.
	''' </summary>
	Private Sub txtSifra_Firma_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Firma.Validated
		If txtSifra_Firma.Text.Trim = "" Then
			MsgBox("Poleto e zadolzitelno!", MsgBoxStyle.Information)
			If bImaFirmi = True Then Me.ActiveControl = txtSifra_Firma
		Else
			MoiRabotnik.Sifra_Firma = txtSifra_Firma.Text
		End If
	End Sub

	''' <summary>
	''' Returns True only when the query counts more than zero non-null Sifra_Firma values. It uses
	''' the shared connection cn, which must already be open. Any SQL or other exception shows a
	''' message box and leaves the result False.
	''' </summary>
	Private Function ProveriFirmi() As Boolean
		ProveriFirmi = False
		Dim cm As New SqlCommand
		Try
			With cm
				.Connection = cn
				.CommandText = "SELECT COUNT(Sifra_Firma) FROM Firmi"
				.CommandType = CommandType.Text
				Dim re As SqlDataReader = .ExecuteReader()
				Dim br As Integer = 0
				' COUNT yields a single row, but Read is still checked before Item(0) is touched.
				If re.Read Then
					br = Konv.ObjVoInt(re.Item(0))
				End If
				If br > 0 Then ProveriFirmi = True
				re.Close()
			End With
		Catch exSql As SqlException
			' SQL errors show the server error number as well as the message. Other exceptions
			' show only the message, under a different title.
			MsgBox("MaskRabotnik.ProveriFirmi()" _
				& ControlChars.NewLine _
				& "BR: " & CType(exSql.Number, String) _
				& ControlChars.NewLine _
				& "GRESKA: " & exSql.Message _
				, MsgBoxStyle.Critical, "SQL EXCEPTION")
		Catch expos As Exception
			MsgBox("MaskRabotnik.ProveriFirmi()" _
				& ControlChars.NewLine _
				& "GRESKA: " & expos.Message _
				, MsgBoxStyle.Critical, "EXCEPTION")
		End Try
	End Function

	''' <summary>
	''' Keeps the box to a single code. The text is trimmed and upper-cased, blank becomes "M", and
	''' anything other than "M" becomes "@"; for example, typing "z" gives "Z", which becomes "@".
	''' Setting Text raises this event again, but on that pass the value is already "M" or "@" and
	''' stays the same, so the repetition stops.
	''' </summary>
	Private Sub txtPol_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPol.TextChanged
		Dim Kako As String = txtPol.Text.Trim.ToUpper
		If Kako = "" Then Kako = "M"
		If Kako <> "M" Then Kako = "@"
		txtPol.Text = Kako
		' Selecting all the text lets the next keystroke replace the single character instead of
		' adding to it.
		txtPol.SelectAll()
	End Sub

	Private Sub txtPol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPol.Validated
		' A blank box is refilled with "M" on screen. Only a non-blank value is written to Pol.
		If txtPol.Text.Trim = "" Then
			txtPol.Text = "M"
		Else
			MoiRabotnik.Pol = txtPol.Text
		End If
	End Sub

	Private Sub txtPov_Smetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPov_Smetka.Validated
		MoiRabotnik.Pov_Smetka = txtPov_Smetka.Text
	End Sub

	Private Sub txtVid_Staz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVid_Staz.Validated
		' Trimmed before it is stored, unlike the other text fields, which are copied as typed.
		MoiRabotnik.Vid_Staz = txtVid_Staz.Text.Trim

	End Sub

	Private Sub txtProc_0047_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProc_0047.Validated
		' Math.Round on a Decimal rounds halves to the even digit, so 12.35 becomes 12.4 and 12.25
		' becomes 12.2. The box is rewritten so it shows exactly the value stored.
		Dim Vrednost As Decimal = Konv.ObjVoDec(txtProc_0047.Text)
		Vrednost = Math.Round(Vrednost, 1) 'Zaokruzuvanje
		txtProc_0047.Text = Konv.ObjVoStr(Vrednost)
		MoiRabotnik.Proc_0047 = Vrednost
	End Sub

	Private Sub txtProc_BenStaz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProc_BenStaz.Validated
		' Same rounding as Proc_0047: to one decimal place with halves to even, then written back
		' to the box before it is stored.
		Dim Vrednost As Decimal = Konv.ObjVoDec(txtProc_BenStaz.Text)
		Vrednost = Math.Round(Vrednost, 1) 'Zaokruzuvanje
		txtProc_BenStaz.Text = Konv.ObjVoStr(Vrednost)
		MoiRabotnik.Proc_BenStaz = Vrednost
	End Sub

	Private Sub txtId_Card_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtId_Card.Validated
		' Stored as the raw text, while MoiRabotnik_DodeliOdObj reads IdCard back through
		' Konv.ObjVoStr.
		MoiRabotnik.IdCard = txtId_Card.Text

	End Sub
#End Region

End Class
