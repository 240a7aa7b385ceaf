''' <summary>
''' Summary description for MaskPregled.
''' </summary>
Public Class MaskPregled

       ''' <summary>
       ''' Folder prefix for the button images, joined directly to file names such as "save.ico", so
       ''' it must end with a path separator.
       ''' </summary>
       Private wPatekaExe As String
	''' <summary>
	''' Height of the bottom strip. The thumbnail buttons use this height minus 50, so 100 pixels
	''' with the default, and the browser height is reduced by it.
	''' </summary>
	Private wVisinaLenta As Integer = 150
	Private wSirinaLevaLenta As Integer = 110
	Private WithEvents wbDokumenti As WebBrowser = New WebBrowser
	Private WithEvents wbNazad As New Button
	Private WithEvents wbNapred As New Button
	Private WithEvents wbSpusti As New Button
	Private WithEvents wbPecati As New Button
	''' <summary>
	''' Index into DrugiDokumenti of the document shown in the browser, where -1 means none yet. The
	''' save and print buttons stay inactive until it is 0 or more.
	''' </summary>
	Private tekovenDok As Integer = -1
	''' <summary>
	''' Makes sure DodadiElementi adds the controls only once, because NacrtajBrowser runs again on
	''' every Resize.
	''' </summary>
	Private nacrtavElementi As Boolean = False
       Private wKopcina As New List(Of System.Windows.Forms.Button)
	Private pnlLev As Panel = New Panel
	Private pnlDolu As Panel = New Panel
	Private DrugiDokumenti() As String

	Public Sub New(ByVal wPatekaExe As String, ByVal Naslov As String, ByVal drugiDok() As String)
		Me.Text = Naslov
           Me.wPatekaExe = wPatekaExe
           ' These values are stored before NacrtajEkran runs, because the layout loads images
           ' from wPatekaExe and builds the thumbnails from DrugiDokumenti.
           Me.DrugiDokumenti = drugiDok

		'
		' Required for Windows Form Designer support
		'
		InitializeComponent()

		NacrtajEkran()
       End Sub

	'+++Nasoka od ovie funkcii+++

	'isclucav nov pregleduvac za izgled na dokumenti sto se odeduvaat po paneli dole
	'DINAMICKI SE BRAZE SITE OBJEKTI, SE DODELUVA I IZGLED I ZGOLEMUVANJE SO RESIZE--->
	Private Sub NacrtajEkran()
		' Maximizing can raise Resize, which lays the form out early. The explicit layout calls
		' below repeat that work with the final size.
		Me.WindowState = Windows.Forms.FormWindowState.Maximized
		Me.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
		Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
		' The controls are sized first, then PopolniPodatoci creates the thumbnails, and only then
		' can NacrtajKopcina place them.
		NacrtajBrowser(Me.Width, Me.Height - 10, 0, 0)

		PopolniPodatoci()

		NacrtajKopcina(Me.Width, Me.Height, 0)
	End Sub


	'iscrtuvanje na site kopcina so dodeluvanje na izgled
	Private Sub NacrtajBrowser(ByVal sirinaBrowser As Integer, ByVal visinaBrowser As Integer, ByVal pozicijaLevo As Integer, ByVal pozicijaGore As Integer)
		If nacrtavElementi = False Then
			DodadiElementi()
			nacrtavElementi = True
		End If

		With pnlDolu
			.Location = New Point(pozicijaLevo, visinaBrowser - wVisinaLenta)
			.Size = New Size(sirinaBrowser, wVisinaLenta)
			.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
		End With

		With pnlLev
			.Location = New Point(pozicijaLevo, pozicijaGore)
			.Size = New Size(wSirinaLevaLenta, visinaBrowser - wVisinaLenta)
			.Anchor = AnchorStyles.Top Or AnchorStyles.Left

			' From here pozicijaLevo moves left to right. For a width of 1280 it becomes 110 after
			' the left panel and 160 after the back button, the browser gets a width of
			' 1280-160-50=1070, the back button sits at 110 and the next button at 160+1070=1230.
			pozicijaLevo = pozicijaLevo + .Width
		End With

		With wbNazad
			.Size = New Size(50, 50)
			pozicijaLevo = pozicijaLevo + .Width
		End With

		With wbDokumenti
			.Location = New Point(pozicijaLevo, pozicijaGore)
			.Size = New Size(sirinaBrowser - pozicijaLevo - 50, visinaBrowser - wVisinaLenta)
			.ScrollBarsEnabled = True
			.TabStop = False
		End With

		pozicijaLevo = pozicijaLevo - wbNazad.Width
		With wbNazad
			' Places the button at the browser's vertical midpoint. That midpoint is computed as a
			' Double and rounded by Convert.ToInt32.
			.Location = New Point(pozicijaLevo, Convert.ToInt32((wbDokumenti.Top + (wbDokumenti.Bottom - wbDokumenti.Top) / 2)))
			.Text = ""
			' Each layout pass loads a fresh image from disk, so the previous one is disposed to
			' free its handle.
			If .Image IsNot Nothing Then .Image.Dispose()
			.Image = System.Drawing.Image.FromFile(wPatekaExe & "prethoden.gif")
			.FlatStyle = FlatStyle.Popup
			.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

			pozicijaLevo = pozicijaLevo + .Width
		End With

		pozicijaLevo = pozicijaLevo + wbDokumenti.Width
		With wbNapred
			.Location = New Point(pozicijaLevo, Convert.ToInt32((wbDokumenti.Top + (wbDokumenti.Bottom - wbDokumenti.Top) / 2)))
			.Size = New Size(50, 50)
			.Text = ""
			If .Image IsNot Nothing Then .Image.Dispose()
			.Image = System.Drawing.Image.FromFile(wPatekaExe & "nareden.gif")
			.FlatStyle = FlatStyle.Popup
			.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
		End With

		With wbSpusti
			.Size = New Size(80, 40)
			' Centres the 80-wide button in the 110-wide left panel, giving an x of 55-40=15.
			.Location = New Point(Convert.ToInt32((wSirinaLevaLenta / 2) - (.Width / 2)), 10)
			.Text = "Превземи"
			.TextAlign = ContentAlignment.BottomLeft
			If .Image IsNot Nothing Then .Image.Dispose()
			.Image = System.Drawing.Image.FromFile(wPatekaExe & "save.ico")
			.ImageAlign = ContentAlignment.BottomRight
			.FlatStyle = FlatStyle.Popup
			.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
			.BackColor = Drawing.Color.FromArgb(189, 189, 214)
		End With

		With wbPecati
			.Size = New Size(80, 40)
			' The y position is the save button's width plus 3, which is 83 with the current
			' sizes.
			.Location = New Point(Convert.ToInt32((wSirinaLevaLenta / 2) - (.Width / 2)), wbSpusti.Width + 3)
			.Text = "Печати"
			.TextAlign = ContentAlignment.BottomLeft
			If .Image IsNot Nothing Then .Image.Dispose()
			.Image = System.Drawing.Image.FromFile(wPatekaExe & "Printers2.ico")
			.ImageAlign = ContentAlignment.BottomRight
			.FlatStyle = FlatStyle.Popup
			.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
			.BackColor = Drawing.Color.FromArgb(189, 189, 214)
		End With
	End Sub


	'iscrtuvanje na site kopcina so dodeluvanje na izgled
	Private Sub NacrtajKopcina(ByVal sirinaEkran As Integer, ByVal visinaEkran As Integer, ByVal wTekKordImgKopce As Integer)
		Dim wSirKopce As Integer = 150
		Dim wSirKopceMax As Integer = wSirKopce
		Dim wIntervalKopce As Integer = 5

		Dim wEkstenzija As String

		If wKopcina.Count > 0 Then
			' Width per button if the strip were split evenly. For example, 10 buttons on 1280
			' pixels gives 128, which is at most 150, so each button is 128 wide with a gap of
			' floor((1280-1280)/10)=0.
			wSirKopceMax = Math.Floor(sirinaEkran / wKopcina.Count)

			If wSirKopceMax <= wSirKopce Then
				wSirKopce = wSirKopceMax
				wIntervalKopce = Math.Floor((sirinaEkran - (wSirKopceMax * wKopcina.Count)) / wKopcina.Count)
			End If

			' Centres the row. With 4 buttons on 1280 pixels the width stays 150 and the gap stays
			' 5, so the row starts at floor(640-155*4/2)=330. With no buttons the start value
			' passed in is left unchanged.
			wTekKordImgKopce = Math.Floor(sirinaEkran / 2 - ((wSirKopce + wIntervalKopce) * wKopcina.Count) / 2)
		End If

           Dim wIKopce As System.Windows.Forms.Button
		For i As Integer = 0 To wKopcina.Count - 1
			wIKopce = wKopcina.Item(i)

			wIKopce.AutoSize = False

               With wIKopce
				.Size = New Size(wSirKopce, wVisinaLenta - 50)
				.Location = New Point(wTekKordImgKopce, 0)
				.BringToFront()

				wTekKordImgKopce = wTekKordImgKopce + (wIntervalKopce + .Width)

				' Tag holds the file path set in DodadiMaloKopce. The extension is lower-cased so
				' that upper-case extensions such as ".JPG" also match.
				wEkstenzija = IO.Path.GetExtension(.Tag.ToString).ToLower()
				' Files with the extension jpg, jpeg, gif or png get a thumbnail of the file itself,
				' scaled to the button size. All other files get the generic document icon. The image
				' of the previous layout is released first.
				If .BackgroundImage IsNot Nothing Then .BackgroundImage.Dispose()
				If wEkstenzija.Contains("jpg") Or wEkstenzija.Contains("jpeg") Or wEkstenzija.Contains("gif") Or wEkstenzija.Contains("png") Then
					.Text = ""
					.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
					' The source image is loaded only to make the thumbnail and is disposed right
					' after.
					Using Izvor As System.Drawing.Image = System.Drawing.Image.FromFile(.Tag.ToString)
						.BackgroundImage = Izvor.GetThumbnailImage(.Width, .Height, Nothing, System.IntPtr.Zero)
					End Using
				Else
					.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
					.BackgroundImage = System.Drawing.Image.FromFile(wPatekaExe & "Text Document.ico")
				End If
			End With
		Next
	End Sub

	'dodadeni sekoga treba dodadeni, zosto nema interfacing, treet lavel
	Private Sub DodadiElementi()
		' Only the save and print buttons live inside the left panel. Their coordinates are
		' relative to that panel.
		pnlLev.Controls.Add(wbSpusti)
		pnlLev.Controls.Add(wbPecati)

		Me.Controls.Add(pnlLev)
		Me.Controls.Add(pnlDolu)
		Me.Controls.Add(wbDokumenti)
		Me.Controls.Add(wbNazad)
		Me.Controls.Add(wbNapred)
	End Sub


	Private Sub MaskPregled_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		' Repeats the whole layout with the new size. This is why NacrtajBrowser and
		' NacrtajKopcina dispose and reload every image.
		NacrtajBrowser(Me.Width, Me.Height - 10, 0, 0)
		NacrtajKopcina(Me.Width, Me.Height, 0)
	End Sub

	'klik na kopce za napred/nazad/spusti/pecati
	Private Sub wbNazad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbNazad.Click
		If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
			' Stops at index 0, so repeated clicks on the first document do nothing.
			If tekovenDok - 1 >= 0 Then
				tekovenDok = tekovenDok - 1
				wbDokumenti.Navigate(DrugiDokumenti(tekovenDok))
			End If
		Else
			wbDokumenti.Navigate("")
		End If
	End Sub

	Private Sub wbNapred_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbNapred.Click
		If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
			' Upper limit is UBound, the last index. Entries are not trimmed or skipped here, so
			' blank entries are still stepped through.
			If tekovenDok + 1 <= UBound(DrugiDokumenti) Then
				tekovenDok = tekovenDok + 1
				wbDokumenti.Navigate(DrugiDokumenti(tekovenDok))
			End If
		Else
			wbDokumenti.Navigate("")
		End If
	End Sub

	Private Sub wbSpusti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbSpusti.Click
		If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
			' Both dialogs act on whatever the browser has loaded. They stay disabled until an
			' index has been chosen.
			If tekovenDok >= 0 Then
				wbDokumenti.ShowSaveAsDialog()
			End If
		End If
	End Sub

	Private Sub wbPecati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbPecati.Click
		If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
			If tekovenDok >= 0 Then
				wbDokumenti.ShowPrintDialog()
			End If
		End If
	End Sub

	Private Sub PopolniPodatoci()
		If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
			' Called with tekovenDok at -1, this moves the index to 0 and opens the first
			' document.
			wbNapred_Click(Nothing, Nothing)
			' Only non-blank paths get a thumbnail, so button positions may not match array
			' indices.
			For i As Integer = 0 To UBound(DrugiDokumenti)
				If DrugiDokumenti(i).Trim <> "" Then
					DodadiMaloKopce(DrugiDokumenti(i).Trim)
				End If
			Next
		End If
	End Sub


	Private Sub DodadiMaloKopce(ByVal patekaDoc As String)
           Dim novaKopce As Button = New Button
           With novaKopce
               .AutoSize = False
               ' Tag keeps the path both for loading the thumbnail image and for navigation on
               ' click.
               .Tag = patekaDoc
               .Text = patekaDoc
               .FlatStyle = FlatStyle.Flat
               ' These buttons are created at runtime, so their Click handler is attached by hand
               ' rather than with Handles.
               AddHandler .Click, AddressOf wKopce_Klik
           End With

           wKopcina.Add(novaKopce)
           pnlDolu.Controls.Add(novaKopce)
       End Sub

       Private Sub wKopce_Klik(ByVal sender As Object, ByVal e As EventArgs)
           If Not DrugiDokumenti Is Nothing AndAlso DrugiDokumenti.Length > 0 Then
               Dim novaKopce As Button = sender
               If novaKopce.Tag.ToString.Trim <> "" Then
                   ' Navigates straight to the button's path without updating tekovenDok, so the
                   ' next and back buttons continue from the index they last used.
                   wbDokumenti.Navigate(novaKopce.Tag.ToString.Trim)
               End If
           End If
       End Sub

   End Class
