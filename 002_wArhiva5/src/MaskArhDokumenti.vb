' Builds and drives the data-entry form for one archive document record, bound to a
' BazaArhDokumenti object that raises DodeliOdObj and SmenetBroj to push values into the controls.
' Each field's Validated handler writes its value back into that object. A configuration flag
' chooses between showing a single stored image in a picture box ("D") and showing a list of
' attached files in an embedded web browser ("B"). In browser mode, the attached files are written
' to an ArhTempDoc folder beside the executable, and tekovenDok is the index used to step through
' them. Optionally, a grid of linked documents is filled through a selection dialog. A
' per-user-group list of year and number pairs, loaded once in the constructor, both proposes and
' restricts the archive number.
Imports System.IO

Public Class MaskArhDokumenti

    ''' <summary>
    ''' The record being edited; WithEvents lets DodeliOdObj and SmenetBroj refresh the controls
    ''' whenever the object's values change.
    ''' </summary>
    Private WithEvents MojarhDokumenti As BazaArhDokumenti

    ''' <summary>
    ''' Display mode read once per form instance: "D" shows a single image in pboxSlika, "B" shows
    ''' attached files in wbDokumenti, and any other value shows neither.
    ''' </summary>
    Dim bSlikaDocPodigni As String = TekParam.ZemiStr("SlikaDocPodigni")

    ''' <summary>
    ''' Rebuilt each time End is pressed in txtArhBroj, so only the latest popup is referenced here.
    ''' </summary>
    Private PopUpArhDok As wArhiva5.NasPanelPopUpArhDok
    ''' <summary>
    ''' Index into MojarhDokumenti.DrugiDokumenti of the file shown in the browser; the navigation,
    ''' delete, save, zoom and open buttons all act on it.
    ''' </summary>
    Private tekovenDok As Integer

    ''' <summary>
    ''' One generator per form, used only to invent temp file names for documents whose local path
    ''' has no file name.
    ''' </summary>
    Private mojRandom As New Random
    ''' <summary>
    ''' Guards DodadiElementi so the browser and its buttons are added to Controls once, even if
    ''' NacrtajBrowser runs again.
    ''' </summary>
    Private nacrtavElementi As Boolean = False
    ''' <summary>
    ''' Starting folder for the multi-file picker in CistoZemiDokument; when empty, the dialog keeps
    ''' its own default.
    ''' </summary>
    Private wPatekaScan As String = Zemi.ZemiKonfig("PatekaScan")
    ''' <summary>
    ''' When "D", the linked-document grid is drawn and the data object is told to load its
    ''' ArhDokrVrski.
    ''' </summary>
    Private bArhivaSoCFMA As String = TekParam.ZemiStr("ArhivaSoCFMA")

    ''' <summary>
    ''' True while focus is in the linked-document grid or its editors; MozePreviewNavig returns the
    ''' opposite.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' "D" switches uploads to DodadiFajlPateka with a remote name and makes viewing use
    ''' PatekaDokLocal instead of the temp copy.
    ''' </summary>
    Dim daliFtp As String = wArhiva5.TekParam.DaliFtp
    Dim patekaFTP As String = wArhiva5.TekParam.ZemiStr("patekaFtp")
    ''' <summary>
    ''' Handed to the data object in the constructor together with username and PatekaExe.
    ''' </summary>
    Dim password As String = wArhiva5.TekParam.ZemiStr("pass")
    Dim username As String = wArhiva5.TekParam.ZemiStr("username")

#Region " Konstruktor "
    ''' <summary>
    ''' Base constructor runs before InitializeComponent, and field initialisers have already read
    ''' configuration by the time the mode flags are copied onto LokObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaArhDokumenti, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.MojarhDokumenti = LokObj

        ' The mode flags go on the data object, not the form, because PodigniSlika,
        ' PodginiDokumenti and the button handlers all read them from MojarhDokumenti.
        If bSlikaDocPodigni = "D" Then
            Me.MojarhDokumenti.DaliPodigniSlika = True
        ElseIf bSlikaDocPodigni = "B" Then
            Me.MojarhDokumenti.DaliPodigniBrowser = True
        End If
        '-----------Proveruva dali postoi temp folder (ArhTempDoc)  
        Dim Golemina As Int64 = 0
        ' The three Try blocks are kept apart, so a failure to create, measure or clear the temp
        ' folder skips only that step and the form still opens.
        Try
            If Not Directory.Exists(modPrv.PatekaExe & "ArhTempDoc\") Then
                Directory.CreateDirectory(modPrv.PatekaExe & "ArhTempDoc\")
            End If

        Catch exc As Exception

        End Try
        Try
            Golemina = Me.ZemiGolemina(modPrv.PatekaExe & "ArhTempDoc\", True)
        Catch exc As Exception

        End Try
        Try
            ' ZemiGolemina sums FileInfo.Length in bytes, so leftovers from earlier sessions are
            ' cleared once they pass 10000 bytes; for example, two files of 4000 and 7000 bytes
            ' total 11000 and are deleted.
            If Golemina > 10000 Then
                Call IzbrisiSeOdTempFolder(modPrv.PatekaExe & "ArhTempDoc\", True)
            End If

        Catch exc As Exception

        End Try
        ' These values are pushed to the object after the mode flags, so they are in place before
        ' any record is loaded.
        MojarhDokumenti.PatekaExe = modPrv.PatekaExe
        MojarhDokumenti.Password = password
        MojarhDokumenti.Username = username
        If bArhivaSoCFMA.Trim() = "D" Then MojarhDokumenti.DaliPodigniDokrVrska = True

        ' The list must exist before PopolniPrivil, which adds to it, and before DrugoLoad calls
        ' txtArhBroj_Enter, which reads its Count.
        listaPrivil = New ArrayList()

        PopolniPrivil()
    End Sub
#End Region

    ' Override na clenovi vo baznata klasa
#Region " Override na funkcii od MaskBaznaKlasa "

    ''' <summary>
    ''' Field order here is the tab and visual order inside each group box; the image or browser
    ''' panel is placed to the right of txtArhBroj, so the first group must already be laid out.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 570, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        'prasanje
        DodPole("m-delovgod", 6, lblDelovGod, txtDelovGod)
        DodPole("m-arhbroj", 6, lblArhBroj, txtArhBroj)
        DodPole("m-podbroevi", 6, lblPodBroevi, txtPodBroevi)
        ZavrsiGroup(600)

        NovGroup(grBoxVtor)

        DodPole("m-predmet", 30, lblPredmet, txtPredmet)
        DodPole("m-datumdok", 10, lblDatumDok, txtDatumDok)
        DodPoleDesno("m-datumarh", 10, lblDatumArh, txtDatumArh)
        DodPole("m-imelice", 13, lblImeLice, txtImeLice)
        DodPoleOpis("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        DodPole("m-brojdok", 6, lblBrojDok, txtBrojDok)
        DodPoleOpis("m-orged", 6, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 10)
        DodPoleOpis("m-sifpodviddok", 6, lblSif_PodVidDok, txtSif_PodVidDok, lblImePodVidDok, 30)
        DodPole("m-brlistadok", 6, lblBr_ListaDok, txtBr_ListaDok)
        DodPoleDesno("m-iznosdok", 6, lblIznos, txtIznos_Dok)
        DodPoleOpis("m-sostdok", 2, lblSif_SostDok, txtSif_SostDok, lblImeSostDok, 30)
        ' Last argument is the resource key for the trailing label lblDodTraenDok that follows the
        ' duration field.
        DodPoleDesno("m-traen", 2, lblTraenDok, txtTraenDok, lblDodTraenDok, "m-dod-dane")
        DodPole("m-vaznost_dok", 10, lblVaznost_Dok, txtVaznost_Dok)
        DodPole("m-pathdok", 25, lblPatekaDok, txtPatekaDok)

        ' cmdBrowse joins the second group here, but its size and position are set only later in
        ' DrugoLoad, next to txtPatekaDok.
        grBoxVtor.Controls.Add(cmdBrowse)

        ' Both viewers are anchored at txtArhBroj.Top: the picture box sits 330 pixels right of
        ' txtArhBroj, and the browser strip begins 380 pixels right of it.
        If bSlikaDocPodigni = "D" Then
            NacrtajSlika()
        ElseIf bSlikaDocPodigni = "B" Then
            NacrtajBrowser(380, txtArhBroj.Right + 380, txtArhBroj.Top)
        End If

        ' The grid goes directly under the path label and inside grBoxVtor, so it must be drawn
        ' before ZavrsiGroup closes that group.
        If bArhivaSoCFMA = "D" Then
            Me.cmdDajListaCFMA = New Button
            With Me.cmdDajListaCFMA
                .BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
                .Width = 100
                .Text = resTek.GetStrRob("m-izberi")
                .TabStop = False
            End With

            ' The button is created here so NacrtajGridArhivaCFMA can place it under the
            ' description label; its Click is wired through Handles on the WithEvents field.
            NacrtajGridArhivaCFMA(lblPatekaDok.Left, lblPatekaDok.Bottom + 5, grBoxVtor, lblPatekaDok.Width, resTek.GetStrRob("l-klikKopceDok"), cmdDajListaCFMA)

            NadoluTekMe(4)
        End If

        ZavrsiGroup(600)
    End Sub

    ''' <summary>
    ''' Runs after the screen is built: it fixes the business year, then proposes an archive number,
    ''' so a new record starts on the number field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ' The year, number and sub-number fields are marked as parts of the record key.
        txtDelovGod.DelOdKluc = True
        txtArhBroj.DelOdKluc = True
        txtPodBroevi.DelOdKluc = True
        lblDatumArh.Height += 10

        Me.Width += 100

        ' Morav da go podesam delovgod na tekovniot
        txtDelovGod.Text = Konv.ObjVoStr(TekParam.DelovGod)

        ' Called directly because setting Text by code does not raise Validated, and the year must
        ' reach the data object before a number is proposed for it.
        txtDelovGod_Validated(Nothing, Nothing)

        ' Vo zapisnik se stava delovgod pa nema da se pominuva
        txtDelovGod.ReadOnly = True

        'sekogas go nudi seldniot Arh_Broj
        txtArhBroj.Text = ""
        ' Text is cleared first so txtArhBroj_Enter asks the object for SledenBroj, after which a
        ' privilege entry for the year may replace it.
        txtArhBroj_Enter(Nothing, Nothing)

        Me.ActiveControl = txtArhBroj

        ' za da ja stave bojata na pozadina na sekoja kontrola
        Me.pboxSlika.BackColor = Color.FromArgb(214, 214, 231)
        '-----------Seta deskno meno za sliki
        SrediDesnoMeniSlika()
        ' cmdBrowse is placed 5 pixels right of txtPatekaDok on the same row; TabStop is off so
        ' keyboard entry moves from field to field.
        With cmdBrowse
            .BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
            .Width = 30
            .Text = "..."
            .Top = txtPatekaDok.Top
            .Left = txtPatekaDok.Right + 5
            .TabStop = False
        End With

        txtPatekaDok.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

    End Sub

    ''' <summary>
    ''' Wires both group boxes regardless of the control passed in, so Pole_Enter is attached to the
    ''' first group's inputs as well.
    ''' </summary>
    Private Sub DodajHandleri(ByVal voGrupa As Control)
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grBoxVtor)
    End Sub

    ''' <summary>
    ''' While the grid is being edited, the base class's preview navigation is refused.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False Else Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Only direct children of the block are scanned; controls nested in inner containers get no
    ''' handler.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim tmpCtrl As Control
        For Each tmpCtrl In MojBlok.Controls
            If (TypeOf tmpCtrl Is OpstTextBox OrElse TypeOf tmpCtrl Is DatumTextBox OrElse _
                TypeOf tmpCtrl Is Button) Then
                AddHandler tmpCtrl.Enter, AddressOf Me.Pole_Enter
            End If
        Next
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Resets the record and, in grid mode, leaves the grid with one blank row and without focus,
    ''' the same state NacrtajGridArhivaCFMA creates.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        'prasanje

        Me.MojarhDokumenti.Odnovo()

        ' Focus moves to the year field only when it can take it; DrugoLoad makes it ReadOnly,
        ' which leaves it Enabled.
        If txtDelovGod.Visible And txtDelovGod.Enabled Then
            Me.ActiveControl = txtDelovGod
        End If
        If bArhivaSoCFMA = "D" Then
            Me.lsvStavkiCFMA.PocniCrtanje()
            Me.lsvStavkiCFMA.BrisiLista()
            Me.lsvStavkiCFMA.DodajRedica()
            Me.lsvStavkiCFMA.ZavrsiCrtanjeBezFokus()
            Me.lsvStavkiCFMA.PocniBezFokus()
        End If


    End Sub

    ''' <summary>
    ''' Copies every value of the loaded record into its control, then loads the image or the
    ''' attached files, then the linked documents.
    ''' </summary>
    Private Sub MojArhDokumenti_DodeliOdObj() Handles MojarhDokumenti.DodeliOdObj
        Dim greska As Greski
        With MojarhDokumenti
            txtDelovGod.Text = .Delov_God
            txtArhBroj.Text = .Arh_Broj
            txtPodBroevi.Text = .PodBroevi
            txtPredmet.Text = .Predmet
            txtDatumDok.Value = .Datum_Dok
            txtSifra_Kup.Text = .Sifra_Kup
            txtImeLice.Text = .Ime_Lice
            txtBrojDok.Text = .BrojDok
            txtSifra_Oe.Text = .Sifra_Oe
            txtDatumArh.Value = .Datum_Arh
            txtSif_PodVidDok.Text = .Sif_ArhPodVidDok
            txtBr_ListaDok.Text = Konv.ObjVoStr(.Br_Lista_Dok)
            txtIznos_Dok.Text = Konv.ObjVoStr(.Iznos_Dok)
            txtSif_SostDok.Text = .Sif_SostDok
            txtTraenDok.Text = .TraenDok
            txtPatekaDok.Text = .PatekaDok
            txtVaznost_Dok.Value = .Vaznost_Dok
            Dim ob As New BazaArhPodVidDok
            ' The validity date is recomputed only when the record has none beyond 1/1/2000: if
            ' the subtype's Trajnost is 5, it becomes today plus 5 years and is written back to
            ' the object.
            If ob.Podigni(txtSif_PodVidDok.Text, PodigniOpcii.Postoecki, greska) Then
                If txtVaznost_Dok.Value <= Konv.TxtVoDate("1/1/2000") Then
                    txtVaznost_Dok.Value = Date.Today.AddYears(ob.Trajnost)
                    .Vaznost_Dok = txtVaznost_Dok.Value
                End If
            End If

            ' PodginiDokumenti checks DaliPodigniBrowser itself, so in a mode other than "D" or
            ' "B" neither viewer is filled.
            If .DaliPodigniSlika Then
                PodigniSlika()
            Else
                PodginiDokumenti()
            End If
            If .DaliPodigniDokrVrska Then
                PodginiArhDokrVrski()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Clears both the shown image and the object's bytes, so the removal is saved with the record.
    ''' </summary>
    Private Sub CistoBrisiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        With pboxSlika
            .Image = Nothing
        End With
        Me.MojarhDokumenti.Slika = Nothing
    End Sub
    ''' <summary>
    ''' Opened from the context menu and by a left click on the picture box; the chosen file is read
    ''' whole into memory.
    ''' </summary>
    Private Sub CistoZemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim OFD As New OpenFileDialog
        Try
            OFD.Filter = "Image Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico|" & "All files (*.*)|*.*"
        Catch exArg As ArgumentException
            MsgBox("Argument exception: " & Chr(13) & Chr(10) & exArg.Message, MsgBoxStyle.Critical)

        End Try

        If OFD.ShowDialog = DialogResult.OK Then
            '----------Zema KOMPLETNO PATEKA DO SLIKA.
            Dim sPatekaSlika As String = OFD.FileName.Trim

            ' The file is checked again after the dialog because it may have been removed in the
            ' meantime.
            If Not System.IO.File.Exists(sPatekaSlika) Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Dim Fajl As System.IO.FileStream
            Dim sb As Byte()
            Try
                Dim vGolemina As Integer
                Fajl = Nothing
                Fajl = New System.IO.FileStream(sPatekaSlika, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Dim finSlika As New System.IO.FileInfo(sPatekaSlika)
                Dim lGolemina As Long = finSlika.Length
                ' Convert.ToInt32 throws OverflowException for files above Int32.MaxValue bytes;
                ' that falls into the general Catch and is shown as a message.
                vGolemina = Convert.ToInt32(lGolemina)
                ' A VB array bound is the last index, so vGolemina - 1 gives exactly vGolemina
                ' bytes.
                sb = New Byte(vGolemina - 1) {}
                Fajl.Read(sb, 0, vGolemina)

                'Postavuvanje slika vo Masta
                pboxSlika.Image = System.Drawing.Image.FromStream(New MemoryStream(sb))

                Fajl.Close()

                'Prefrlanje podatok vo obj
                MojarhDokumenti.Slika = sb
            Catch exIo As IOException
                MsgBox("IOException" & Chr(13) & Chr(10) & exIo.Message, MsgBoxStyle.Exclamation)

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Finally
                ' The Finally also covers a failure after the stream is opened, such as a file
                ' that is not a valid image.
                If Fajl IsNot Nothing Then Fajl.Close()
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Adds one or more files to the record's attachment list, then shows the last attachment in
    ''' the browser.
    ''' </summary>
    Private Sub CistoZemiDokument(ByVal sender As Object, ByVal e As System.EventArgs) Handles wbPostavi.Click
        Dim OFD As New OpenFileDialog
        ' -----------------Ovozmozuva odednas da se selektiraat povekje fajlovi
        OFD.Multiselect = True
        If wPatekaScan <> "" Then
            OFD.InitialDirectory = wPatekaScan
        End If

        Try
            OFD.Filter = "Supported Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico, *.pdf )|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico;*.pdf|" & "All files (*.*)|*.*"
        Catch exArg As ArgumentException
            MsgBox("Argument exception: " & Chr(13) & Chr(10) & exArg.Message, MsgBoxStyle.Critical)

        End Try

        If OFD.ShowDialog = DialogResult.OK Then
            '----------Zema KOMPLETNO PATEKA DO SLIKA.
            Dim sPatekaDoc As String = ""
            Dim i As Integer
            For i = 0 To OFD.FileNames.Length - 1

                sPatekaDoc = OFD.FileNames(i)

                ' A missing file ends the whole handler: files added earlier in the loop stay
                ' attached, but the preview step below does not run.
                If Not System.IO.File.Exists(sPatekaDoc) Then
                    MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                Try
                    'da primi podatok doc(fajl)
                    Dim fin1 As New System.IO.FileInfo(sPatekaDoc)
                    Dim Fajl As System.IO.FileStream
                    Fajl = Nothing
                    Fajl = New System.IO.FileStream(sPatekaDoc, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim fin As New System.IO.FileInfo(sPatekaDoc)
                    Dim lGolemina As Long = fin.Length
                    Dim vGolemina As Int32
                    vGolemina = Convert.ToInt32(lGolemina)
                    Dim PokDoc As Byte()
                    ReDim PokDoc(vGolemina - 1)
                    Fajl.Read(PokDoc, 0, vGolemina)

                    Fajl.Close()
                    ' In FTP mode the remote name is built from the record key and the file name;
                    ' for year "15", number "7", sub-number "2" and file a.pdf it is patekaFTP &
                    ' "15_7_2_a.pdf".
                    If daliFtp.Equals("D") Then
                        MojarhDokumenti.DodadiFajlPateka(sPatekaDoc, patekaFTP & txtDelovGod.Text & "_" & txtArhBroj.Text & "_" & txtPodBroevi.Text & "_" & fin1.Name, PokDoc)
                    Else
                        MojarhDokumenti.DodadiFajl(PokDoc, sPatekaDoc)
                    End If

                Catch exIo As IOException
                    MsgBox("IOException" & Chr(13) & Chr(10) & exIo.Message, MsgBoxStyle.Exclamation)

                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try
            Next
            Try
                ' The new attachment is shown inside an iframe through its temp path, and
                ' tekovenDok moves to it so the navigation buttons continue from there; any
                ' failure here is silently ignored.
                Dim posleden As Integer = UBound(MojarhDokumenti.DrugiDokumenti)
                If posleden >= 0 Then
                    Me.wbDokumenti.DocumentText = "<html><body> <iframe src=""" & MojarhDokumenti.DrugiDokumenti(posleden).PatekaDokTemp & _
                """ frameborder=" & """0""" & " marginheight=" & """0""" & _
                " marginwidth=" & """0""" & " width=" & """100%""" & " height=" & """100%""" & " scrolling=" & """auto""" & "></iframe> </body> </html>"
                    Me.lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(posleden).PatekaDokTemp)
                    tekovenDok = posleden

                End If
            Catch exep As Exception

            End Try
        End If

    End Sub


    ''' <summary>
    ''' Turns the object's byte array into an Image; Nothing bytes leave the box empty, and bad
    ''' image data is reported in a message box.
    ''' </summary>
    Private Sub PodigniSlika()
        If Not MojarhDokumenti.DaliPodigniSlika Then
            pboxSlika.Image = Nothing

        Else
            Try

                If MojarhDokumenti.Slika Is Nothing Then
                    pboxSlika.Image = Nothing
                Else
                    'Podigni slika:
                    Dim ms As New MemoryStream(MojarhDokumenti.Slika)
                    pboxSlika.Image = System.Drawing.Image.FromStream(ms)
                End If


            Catch ioExc As IOException
                MsgBox("IOException" & Chr(13) & Chr(10) & ioExc.Message, MsgBoxStyle.Critical)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' In browser mode, clears the viewer and then shows the first attachment; any exception is
    ''' swallowed, which leaves the viewer blank.
    ''' </summary>
    Private Sub PodginiDokumenti()
        If Not MojarhDokumenti.DaliPodigniBrowser Then
        Else
            Try
                wbDokumenti.Navigate("")
                lblImeDok.Text = ""
                If MojarhDokumenti.ImaDrugiDokumenti Then
                    ' In FTP mode, a first attachment whose PatekaFTP starts with "ftp" is shown
                    ' from its local path without writing temp copies; a PatekaFTP shorter than
                    ' three characters throws and ends here.
                    If daliFtp = "D" Then
                        tekovenDok = 0
                        If (MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaFTP.Substring(0, 3).Equals("ftp")) Then

                            wbDokumenti.ScrollBarsEnabled = True
                            wbDokumenti.Navigate(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokLocal)
                            lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokLocal)
                        Else
                            ' Temp copies of all attachments must be written first, because
                            ' navigation reads PatekaDokTemp.
                            If ZacuvajLokalno() Then
                                tekovenDok = 0
                                wbDokumenti.ScrollBarsEnabled = True
                                wbDokumenti.Navigate(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                                lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                            End If
                        End If
                    Else
                        If ZacuvajLokalno() Then
                            tekovenDok = 0
                            wbDokumenti.ScrollBarsEnabled = True
                            wbDokumenti.Navigate(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                            lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                        End If
                    End If
                End If
            Catch exp As Exception

            End Try

        End If


    End Sub
    ''' <summary>
    ''' Either fills the grid with the record's links or resets it to one blank row, so links from
    ''' the previous record do not remain.
    ''' </summary>
    Private Sub PodginiArhDokrVrski()
        If Not MojarhDokumenti.DaliPodigniDokrVrska Then
        Else
            Try
                If MojarhDokumenti.ImaArhDokrVrski Then
                    NapolniArhDokrVrski(MojarhDokumenti.ArhDokrVrski)
                Else
                    Me.lsvStavkiCFMA.BrisiLista()
                    Me.lsvStavkiCFMA.DodajRedica()
                End If
            Catch exp As Exception
                MsgBox(exp.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Writes each attachment's bytes to ArhTempDoc under its own file name and stores that path in
    ''' PatekaDokTemp; outside browser mode it does nothing and reports success.
    ''' </summary>
    Private Function ZacuvajLokalno() As Boolean
        ZacuvajLokalno = False
        Dim i As Integer
        Dim Koefic As Integer
        Try
            If Not MojarhDokumenti.DaliPodigniBrowser Then
                ZacuvajLokalno = True
                Exit Function
            End If
            If Not Directory.Exists(modPrv.PatekaExe & "ArhTempDoc") Then
                Directory.CreateDirectory(modPrv.PatekaExe & "ArhTempDoc")
            End If
            Dim patekaTemp As String = modPrv.PatekaExe & "ArhTempDoc\"
            Dim imeFajlTemp As String
            With MojarhDokumenti
                For i = 0 To UBound(.DrugiDokumenti)
                    imeFajlTemp = Path.GetFileName(.DrugiDokumenti(i).PatekaDokLocal)
                    ' An attachment without a file name gets "ArhDok" plus a non-negative random
                    ' number, so it still gets a distinct temp name.
                    If imeFajlTemp.Trim = "" Then
                        Koefic = mojRandom.Next
                        imeFajlTemp = "ArhDok" & Koefic.ToString
                    End If
                    ' The temp file is written afresh, so a same-named file of another record
                    ' does not stay in its place.
                    Try

                        Dim Buflen As Integer = 1024
                        Dim PrivremenoCitaj As New MemoryStream(.DrugiDokumenti(i).PodatokDok)

                        Dim PrivremenoOdlozi As Stream = File.Create(patekaTemp & imeFajlTemp)
                        ' Declared with bound Buflen, the array holds 1025 bytes; reads ask for
                        ' only 1024, so the last slot is never filled.
                        Dim bojta(Buflen) As Byte
                        Dim Rabota As Boolean = True
                        Do While Rabota
                            Dim KolkuProcitao = PrivremenoCitaj.Read(bojta, 0, Buflen)
                            If KolkuProcitao > 0 Then
                                PrivremenoOdlozi.Write(bojta, 0, KolkuProcitao)
                                Rabota = True
                            Else
                                Rabota = False
                            End If
                        Loop

                        PrivremenoCitaj.Close()
                        PrivremenoOdlozi.Close()
                        .DrugiDokumenti(i).PatekaDokTemp = patekaTemp & imeFajlTemp

                    Catch ex As Exception
                        MsgBox("Nemozam da zacuvam privremeno : " & ex.Message)
                    End Try
                Next
            End With
            ZacuvajLokalno = True
        Catch ex As Exception
            ZacuvajLokalno = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attaches the two-item context menu to the picture box; both items act on pboxSlika and
    ''' MojarhDokumenti.Slika.
    ''' </summary>
    Private Sub SrediDesnoMeniSlika()
        With DesnoMeniSlika.MenuItems
            .Add(New MenuItem("Stavi slika", New EventHandler(AddressOf Me.CistoZemiSlika)))
            .Add(New MenuItem("Brisi slika", New EventHandler(AddressOf Me.CistoBrisiSlika)))
        End With
        pboxSlika.ContextMenu = DesnoMeniSlika
    End Sub
    ''' <summary>
    ''' A right click is left to the context menu, so only the left button opens the file picker.
    ''' </summary>
    Private Sub pboxSlika_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pboxSlika.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            CistoZemiSlika(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Keeps a 3:4 portrait shape: height 380 gives width Math.Round(285.0) = 285.
    ''' </summary>
    Private Sub LokSlikaMala()
        With pboxSlika
            .Location = New Point(txtArhBroj.Right + 330, txtArhBroj.Top)

            .Height = 380
            .Width = Math.Round(.Height * 0.75, 0)
        End With
    End Sub
    ''' <summary>
    ''' The picture box goes on the form itself, not in a group box, so its coordinates are
    ''' form-relative.
    ''' </summary>
    Private Sub NacrtajSlika()
        Me.Controls.Add(pboxSlika)
        With pboxSlika
            LokSlikaMala()
            .BorderStyle = BorderStyle.FixedSingle
            .SizeMode = PictureBoxSizeMode.StretchImage
            .TabStop = False
            .BackColor = Color.Gray
        End With

    End Sub
    ''' <summary>
    ''' All browser-mode controls are added to the form directly; NacrtajBrowser positions them
    ''' afterwards.
    ''' </summary>
    Private Sub DodadiElementi()
        Me.Controls.Add(wbDokumenti)
        Me.Controls.Add(wbNazad)
        Me.Controls.Add(wbNapred)
        Me.Controls.Add(wbPostavi)
        Me.Controls.Add(wbBrisi)
        Me.Controls.Add(lblImeDok)
        Me.Controls.Add(wbSpusti)
        Me.Controls.Add(wbPrikazi)
        Me.Controls.Add(wbZoom)

    End Sub

#End Region

#Region "Osnovni funkcii od Override"

    ''' <summary>
    ''' Lays out a description label on the left with the select button at its bottom, and the
    ''' editable grid to its right, 400 wide and VisinaGrid tall.
    ''' </summary>
    Private Sub NacrtajGridArhivaCFMA(ByVal pozicijaLevo As Integer, _
                        ByVal pozicijaGore As Integer, _
                        ByVal voGrupa As Control, _
                        ByVal sirinaLabela As Integer, _
                        ByVal opis As String, _
                        ByVal kopceKlik As Button)

        Dim VisinaGrid As Integer = 100

        'Na ova mesto vo ovaa grupa se vnesuva dopolnitelno pole
        'Labela za prasanje:
        Me.lblOpisArhCfma = New System.Windows.Forms.Label

        With Me.lblOpisArhCfma
            .AutoSize = False
            .Size = New System.Drawing.Size(sirinaLabela - 5, 100)
            .TextAlign = ContentAlignment.TopLeft

            .Text = opis
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
        End With

        If Not kopceKlik Is Nothing Then
            ' Horizontal position takes the midpoint of the left edge and the label width, not of
            ' the label's span; with left 10, width 200 and a 100-wide button: 210 / 2 - 50 = 55,
            ' and the bottom aligns with the grid's bottom.
            kopceKlik.Location = New System.Drawing.Point( _
                  Convert.ToInt32(((pozicijaLevo + sirinaLabela) / 2) - (kopceKlik.Width / 2)), _
                  pozicijaGore + VisinaGrid - kopceKlik.Height)
            voGrupa.Controls.Add(kopceKlik)
        End If

        pozicijaLevo += sirinaLabela
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'List i Edit
        Me.lsvStavkiCFMA = New NasLstEd("lsvStavkiCFMA", pozicijaLevo, pozicijaGore, 400, VisinaGrid, Nothing, False, New Font(TekProm.fontTekLat, 8), New Font(TekProm.fontTekLat, 9))

        With Me.lsvStavkiCFMA
            .GridLines = True
            .MozeBrisenjeRed = True
            .TabIndex = 1

            'Prv se crta. Uste se nema nacrtano svoi vo lista
            .PocniCrtanje()

            .DodajKolona("Sifra_Oe", resTek.GetStrRob("m-orEd"), Me.txtListaSifra_Oe, 50, False, Nothing)
            .DodajKolona("Sifra_Dok", resTek.GetStrRob("m-sifDok"), Me.txtListaSifra_Dok, 50, False, Nothing)
            .DodajKolona("Broj_Dok", resTek.GetStrRob("m-brDok"), Me.txtListaBroj_Dok, 70, False, Nothing)
            .DodajKolona("Sifra_nal", resTek.GetStrRob("m-sifNal"), Me.txtListaSifra_Nal, 50, False, Nothing)
            .DodajKolona("Broj_nal", resTek.GetStrRob("m-brNal"), Me.txtListaBroj_Nal, 70, False, Nothing)
            .DodajKolona("Datum_Nalog", resTek.GetStrRob("m-datNal"), Me.txtDatumNalog, 80, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()

        End With

        'Se stava vo kontrolerot
        voGrupa.Controls.AddRange(New Control() {Me.lblOpisArhCfma, Me.lsvStavkiCFMA, Me.txtListaSifra_Oe, _
                Me.txtListaSifra_Dok, Me.txtListaBroj_Dok, Me.txtListaSifra_Nal, _
                Me.txtListaBroj_Nal, Me.txtDatumNalog})

        ' Pole_Enter1 is added after DodajHandleri; a control that gets both handlers runs them in
        ' the order added, so the flag ends up True for grid editors.
        Me.DodajHandleri(voGrupa)
        AddHandler Me.lsvStavkiCFMA.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtListaSifra_Oe.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtListaSifra_Dok.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtListaBroj_Dok.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtListaSifra_Nal.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtListaBroj_Nal.Enter, AddressOf Me.Pole_Enter1
        AddHandler Me.txtDatumNalog.Enter, AddressOf Me.Pole_Enter1
        Me.lsvStavkiCFMA.PocniBezFokus()

    End Sub
    ''' <summary>
    ''' Builds a horizontal strip: back button, browser, forward button, then the file-name label
    ''' and the action buttons under the browser.
    ''' </summary>
    Private Sub NacrtajBrowser(ByVal visinaBrowser As Integer, ByVal pozicijaLevo As Integer, ByVal pozicijaGore As Integer)

        If Not nacrtavElementi Then
            Me.DodadiElementi()
            nacrtavElementi = True
        End If
        With wbNazad

            ' Back and forward buttons sit halfway down the browser: with visinaBrowser 380 they
            ' are 190 pixels below its top.
            .Location = New Point(pozicijaLevo, pozicijaGore + System.Convert.ToInt32(visinaBrowser * 0.5))
            .Size = New Size(30, 30)
            .Text = resTek.GetString("cmd-nazad")
            ' Bitmap.FromFile throws if the icon is missing beside the executable; only the
            ' wbPrikazi icon at the end is protected by a Try.
            .Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "prethoden.gif")
            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            pozicijaLevo += .Width

        End With
        With wbDokumenti
            .Location = New Point(pozicijaLevo, pozicijaGore)
            .Height = visinaBrowser
            ' Same 3:4 shape as the picture box: 380 high gives 285 wide, so the forward button
            ' lands 30 + 285 pixels right of the start.
            .Width = Math.Round(.Height * 0.75, 0)
            .ScrollBarsEnabled = True
            .TabStop = False
            pozicijaLevo += .Width

        End With
        With wbNapred
            .Location = New Point(pozicijaLevo, pozicijaGore + System.Convert.ToInt32(visinaBrowser * 0.5))
            .Size = New Size(30, 30)
            .Text = resTek.GetString("cmd-napred")
            .Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "nareden.gif")
            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

        End With

        ' Steps back to the browser's left edge and below its bottom, so the label and button row
        ' line up under the browser, not under the back button.
        pozicijaLevo -= Me.wbDokumenti.Width
        pozicijaGore += visinaBrowser

        With lblImeDok
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(200, 20)
            .Font = New Font(TekProm.fontTekLat, 9)
        End With

        ' The action buttons start 30 pixels under the label; each advances pozicijaLevo by its
        ' width plus a 2-pixel gap.
        pozicijaGore += 30
        With wbPostavi
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(100, 40)

            .Text = resTek.GetString("c-postaviDok")
            .Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "89.ico")
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft

            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            .BackColor = Color.FromArgb(189, 189, 214)
            pozicijaLevo += .Width + 2
        End With

        With wbBrisi
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(60, 40)
            .Text = resTek.GetString("c-brisi")
            .Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "Rec1.ico")
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft

            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            .BackColor = Color.FromArgb(189, 189, 214)
            pozicijaLevo += .Width + 2
        End With

        With wbSpusti
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(80, 40)
            .Text = resTek.GetString("c-prevzemiDok")
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft
            .Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "save.ico")
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight

            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            .BackColor = Color.FromArgb(189, 189, 214)
            pozicijaLevo += .Width + 2
        End With
        With wbPrikazi
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(70, 70)
            .Text = resTek.GetString("p-prik")
            .TextAlign = System.Drawing.ContentAlignment.TopLeft

            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .FlatStyle = FlatStyle.Flat
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            .BackColor = Color.DarkGray
            pozicijaLevo += .Width + 2
        End With
        With wbZoom
            .Location = New System.Drawing.Point(pozicijaLevo, pozicijaGore)
            .Size = New System.Drawing.Size(70, 40)
            .Text = resTek.GetString("c-zgolemi")
            .FlatStyle = FlatStyle.Popup
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            .BackColor = Color.FromArgb(189, 189, 214)
        End With
        Try
            wbPrikazi.Image = System.Drawing.Bitmap.FromFile(modPrv.PatekaExe & "a-analmatd.ico")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Hendlers"
    ''' <summary>
    ''' Runs on every entry into the field: an empty field gets SledenBroj, and then a privilege
    ''' entry for the year, if any, overwrites whatever is there.
    ''' </summary>
    Private Sub txtArhBroj_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtArhBroj.Enter

        If txtArhBroj.Text = "" Then
            txtArhBroj.Text = MojarhDokumenti.SledenBroj
        End If


        PonudiArhBrojZaDelovGod(txtDelovGod.Text)
    End Sub

    ''' <summary>
    ''' End opens a popup tied to the number and sub-number fields; F12 in the same field is handled
    ''' separately by txtArhBroj_KeyDown.
    ''' </summary>
    Private Sub txtArhBroj_KeyDownPopUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtArhBroj.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.End Then
            PopUpArhDok = New wArhiva5.NasPanelPopUpArhDok(modPrv.oForm, 5, 100, Me.txtArhBroj, Me.txtPodBroevi)
            PopUpArhDok.Aktiviraj()
        End If

    End Sub

    ''' <summary>
    ''' Lets the data object change the number, for example when assigning a new one, and have the
    ''' field follow.
    ''' </summary>
    Private Sub Mojarhdokumenti_SmenetBroj() Handles MojarhDokumenti.SmenetBroj
        txtArhBroj.Text = MojarhDokumenti.Arh_Broj
    End Sub
    ''' <summary>
    ''' A sub-number is proposed only for an empty field, so a typed or looked-up value is kept.
    ''' </summary>
    Private Sub txtPodBroevi_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPodBroevi.Enter

        If txtPodBroevi.Text = "" Then
            txtPodBroevi.Text = MojarhDokumenti.SledenBrojPodBroevi()
        End If
    End Sub

    ''' <summary>
    ''' The lookup returns the chosen number and, through podBroj, the sub-number; Validated is
    ''' called by hand because Text set in code does not raise it.
    ''' </summary>
    Private Sub txtArhBroj_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtArhBroj.KeyDown

        If e.KeyCode = System.Windows.Forms.Keys.F12 AndAlso txtDelovGod.Text.Trim <> "" Then
            Dim podBroj As String = ""
            txtArhBroj.Text = UnvPreglarhBroj.PreglArhDok(txtDelovGod.Text, podBroj)
            txtArhBroj_Validated(Nothing, Nothing)
            If podBroj <> "" Then
                txtPodBroevi.Text = podBroj
                txtPodBroevi_Validated(Nothing, Nothing)
            End If

        End If
    End Sub

    Private Sub txtPodBroevi_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtPodBroevi.KeyDown

        ' Sub-numbers can be listed only once both year and number are filled.
        If e.KeyCode = System.Windows.Forms.Keys.F12 AndAlso txtDelovGod.Text.Trim <> "" AndAlso txtArhBroj.Text <> "" Then
            Me.txtPodBroevi.Text = UnvPreglarhBroj.PreglPodBroeviArhDokument(txtDelovGod.Text, txtArhBroj.Text)

        End If

    End Sub

    Private Sub txtDelovGod_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDelovGod.Validated
        MojarhDokumenti.Delov_God = txtDelovGod.Text
    End Sub

    ''' <summary>
    ''' The number goes into the object before the privilege check; when it fails, the message is
    ''' shown and OdPocetok resets the whole record.
    ''' </summary>
    Private Sub txtArhBroj_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtArhBroj.Validated
        MojarhDokumenti.Arh_Broj = txtArhBroj.Text
        If Not ProveriPrivil(txtDelovGod.Text, txtArhBroj.Text) Then
            Msg.Por("p-nemapriv")
            OdPocetok()
        End If
    End Sub

    Private Sub txtPodBroevi_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPodBroevi.Validated
        MojarhDokumenti.PodBroevi = txtPodBroevi.Text
    End Sub

    Private Sub txtPredmet_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPredmet.Validated
        MojarhDokumenti.Predmet = txtPredmet.Text
    End Sub

    Private Sub txtImeLice_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtImeLice.Validated
        MojarhDokumenti.Ime_Lice = txtImeLice.Text
    End Sub

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Kup.Validated
        MojarhDokumenti.Sifra_Kup = txtSifra_Kup.Text
    End Sub

    Private Sub txtBrojDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBrojDok.Validated
        MojarhDokumenti.BrojDok = txtBrojDok.Text
    End Sub

    Private Sub txtDatumDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatumDok.Validated
        MojarhDokumenti.Datum_Dok = txtDatumDok.Value
    End Sub

    Private Sub txtDatumArh_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatumArh.Validated
        MojarhDokumenti.Datum_Arh = txtDatumArh.Value
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Oe.Validated
        MojarhDokumenti.Sifra_Oe = txtSifra_Oe.Text
    End Sub

    ''' <summary>
    ''' Unlike DodeliOdObj, choosing a subtype always resets the validity date to today plus the
    ''' subtype's Trajnost, even if a date was already set.
    ''' </summary>
    Private Sub txtSif_ArhPodVidDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSif_PodVidDok.Validated
        MojarhDokumenti.Sif_ArhPodVidDok = txtSif_PodVidDok.Text
        Dim greska As Greski
        Dim ob As New BazaArhPodVidDok
        If ob.Podigni(txtSif_PodVidDok.Text, PodigniOpcii.Postoecki, greska) Then
            txtVaznost_Dok.Value = Date.Today.AddYears(ob.Trajnost)
            MojarhDokumenti.Vaznost_Dok = txtVaznost_Dok.Value
        End If

    End Sub

    Private Sub txtBr_ListaDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBr_ListaDok.Validated
        ' Text goes through Konv conversions, so whatever they return for non-numeric input is
        ' what the object receives.
        MojarhDokumenti.Br_Lista_Dok = Konv.ObjVoInt(Me.txtBr_ListaDok.Text)
    End Sub

    Private Sub txtIznos_Dok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIznos_Dok.Validated
        MojarhDokumenti.Iznos_Dok = Konv.ObjVoDec(Me.txtIznos_Dok.Text)
    End Sub

    Private Sub txtSif_SostDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSif_SostDok.Validated
        MojarhDokumenti.Sif_SostDok = txtSif_SostDok.Text
    End Sub

    Private Sub txtTraen_Dok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtTraenDok.Validated
        MojarhDokumenti.TraenDok = txtTraenDok.Text
    End Sub

    Private Sub txtPateka_Dok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPatekaDok.Validated
        MojarhDokumenti.PatekaDok = txtPatekaDok.Text

    End Sub

    Private Sub txtVaznost_Dok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtVaznost_Dok.Validated
        MojarhDokumenti.Vaznost_Dok = txtVaznost_Dok.Value
    End Sub


#End Region

#Region "Kontroli"

    ''' <summary>
    ''' Deletes the current attachment and then reuses wbNazad_Click to move one step back; if the
    ''' first one is deleted while others remain, the index is set to 1 so that stepping back shows
    ''' index 0.
    ''' </summary>
    Private Sub wbBrisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbBrisi.Click
        If MojarhDokumenti.DaliPodigniBrowser Then
            If (Not MojarhDokumenti.ImaDrugiDokumenti) OrElse (MojarhDokumenti.DrugiDokumenti Is Nothing) Then Exit Sub
            If tekovenDok < 0 OrElse tekovenDok > UBound(MojarhDokumenti.DrugiDokumenti) Then Exit Sub
            MojarhDokumenti.BrisiFajl(tekovenDok)
            If tekovenDok = 0 AndAlso MojarhDokumenti.DrugiDokumenti IsNot Nothing Then
                tekovenDok = 1
            End If
            ' When BrisiFajl leaves the array as Nothing, no attachment is left and the viewer is
            ' cleared.
            If MojarhDokumenti.DrugiDokumenti IsNot Nothing Then
                Me.wbNazad_Click(Nothing, Nothing)
            Else
                wbDokumenti.Navigate("")
                lblImeDok.Text = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' Stops at index 0; with no attachments it clears the viewer instead of moving.
    ''' </summary>
    Private Sub wbNazad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbNazad.Click
        If MojarhDokumenti.DaliPodigniBrowser Then
            If MojarhDokumenti.ImaDrugiDokumenti Then
                If ((tekovenDok - 1) < 0) OrElse MojarhDokumenti.DrugiDokumenti Is Nothing Then Exit Sub
                tekovenDok = tekovenDok - 1
                wbDokumenti.Navigate(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
            Else
                wbDokumenti.Navigate("")
                lblImeDok.Text = ""
            End If


        End If
    End Sub

    ''' <summary>
    ''' Stops at the last index given by UBound; the viewer shows the temp copy.
    ''' </summary>
    Private Sub wbNapred_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbNapred.Click
        If MojarhDokumenti.DaliPodigniBrowser Then
            If MojarhDokumenti.ImaDrugiDokumenti And MojarhDokumenti.DrugiDokumenti IsNot Nothing Then
                If (tekovenDok + 1) <= UBound(MojarhDokumenti.DrugiDokumenti) Then
                    tekovenDok = tekovenDok + 1
                    wbDokumenti.Navigate(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                    lblImeDok.Text = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current attachment's bytes to a user-chosen file; udahme is set only when at least
    ''' one byte is written.
    ''' </summary>
    Private Sub wbSpusti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbSpusti.Click
        Dim udahme As Boolean = False
        If MojarhDokumenti.DaliPodigniBrowser Then

            If MojarhDokumenti.ImaDrugiDokumenti And MojarhDokumenti.DrugiDokumenti IsNot Nothing Then
                If (tekovenDok >= 0) And (tekovenDok <= UBound(MojarhDokumenti.DrugiDokumenti)) Then

                    Try
                        Dim Fajl As New SaveFileDialog
                        ' The suggested name and extension come from PatekaDokLocal, the original
                        ' path, not from the temp copy.
                        Fajl.FileName = Path.GetFileName(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokLocal)
                        Fajl.DefaultExt = Path.GetExtension(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokLocal)
                        Fajl.RestoreDirectory = True
                        If Fajl.ShowDialog = DialogResult.OK Then

                            Dim Buflen As Integer = 1024
                            Dim PrivremenoCitaj As New MemoryStream(MojarhDokumenti.DrugiDokumenti(tekovenDok).PodatokDok)
                            Using PrivremenoOdlozi As Stream = Fajl.OpenFile
                            Dim bojta(Buflen) As Byte
                            Dim Rabota As Boolean = True
                            Do While Rabota
                                Dim KolkuProcitao = PrivremenoCitaj.Read(bojta, 0, Buflen)
                                If KolkuProcitao > 0 Then
                                    PrivremenoOdlozi.Write(bojta, 0, KolkuProcitao)
                                    Rabota = True
                                    udahme = True
                                Else
                                    Rabota = False
                                End If
                            Loop

                            PrivremenoCitaj.Close()
                            End Using
                        End If
                        ' A cancelled dialog or an empty attachment leaves udahme False, so both
                        ' show the failure message.
                        If udahme Then
                            Msg.Por("p-uspehprevzemiDok")
                        Else
                            Msg.Por("p-greskarevzemiDok")
                        End If
                    Catch ex As Exception
                        Msg.Por("p-greskarevzemiDok")
                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The larger view gets the existing browser control and this form as its owner.
    ''' </summary>
    Private Sub wbZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbZoom.Click
        If MojarhDokumenti.DaliPodigniBrowser Then
            If MojarhDokumenti.ImaDrugiDokumenti And MojarhDokumenti.DrugiDokumenti IsNot Nothing Then
                If (tekovenDok >= 0) And (tekovenDok <= UBound(MojarhDokumenti.DrugiDokumenti)) Then
                    Dim ZomirajBrow As New GolemBrowser(wbDokumenti)
                    ZomirajBrow.Show(Me)
                End If
            End If
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim temp As String() = {"a-arhpodviddok"}
        Return temp
    End Function

    ''' <summary>
    ''' Only the chosen path goes into txtPatekaDok; no file bytes are read.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Dim OFD As New OpenFileDialog
        Try
            OFD.Filter = "Image Files(*.doc, *.rar, *.pdf, *.xls, *.txt, *.docx)|*.doc;*.rar;*.pdf;*.xls;*.txt;*.docx|" & "All files (*.*)|*.*"
        Catch exArg As ArgumentException
            MsgBox("Argument exception: " & Chr(13) & Chr(10) & exArg.Message, MsgBoxStyle.Critical)

        End Try

        If OFD.ShowDialog = DialogResult.OK Then
            '----------Zema KOMPLETNO PATEKA DO SLIKA.
            Dim sPatekaSlika As String = OFD.FileName.Trim

            If Not System.IO.File.Exists(sPatekaSlika) Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
                Exit Sub
            End If
            txtPatekaDok.Text = sPatekaSlika
        End If
        ' Focus is put back on the path field, so its Validated handler copies the path into the
        ' object when focus leaves it.
        Me.ActiveControl = txtPatekaDok
        txtPatekaDok.SelectAll()

    End Sub


#End Region


    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overridable Sub CloseIscisti()
        '---------Ako e pokazuvanje vo browser, treba da se uniste Browser-ot, zosto vo suprotno nema da si go oslobodi 
        'memorijata.
        If MojarhDokumenti.DaliPodigniBrowser Then
            wbDokumenti.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds an unexecuted stored-procedure command for the customer and date and hands it to the
    ''' selection dialog; Izbrani_Dok is replaced only when the user picks at least one document.
    ''' </summary>
    Private Sub PrikaziCFMADok(ByVal Sifra_Kup As Integer, ByRef Izbrani_Dok() As BazaArhDokumenti.ArhDokr_Vrska, ByVal Datum_Dok As Date)
        Dim sqlcmm As New System.Data.SqlClient.SqlCommand
        Try

            With sqlcmm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_DajListaDokr_ZaKomint"
                .Parameters.Clear()
                ' A customer code of 0 or less sends no @Sifra_Kup at all.
                If Sifra_Kup > 0 Then
                    'Sifra_Kup
                    Dim parSif_Kup As New SqlClient.SqlParameter("@Sifra_Kup", Konv.ObjVoInt(Sifra_Kup))
                    .Parameters.Add(parSif_Kup)
                End If

                Dim parDatum_Dok As New SqlClient.SqlParameter("@Datum_Dok", Konv.ObjVoDate(Datum_Dok))
                .Parameters.Add(parDatum_Dok)

            End With
            ' When the customer name is still empty, an Enter keystroke in the customer field
            ' triggers its lookup, and DoEvents lets it finish before the name is used in the
            ' dialog title.
            If Me.lblImeKup.Text.Trim() = "" Then
                Me.txtSifra_Kup.Focus()
                'set focus=> enter=> create command=> nema broj na komint => refocus=> valid=> IME NA KOMINT
                System.Windows.Forms.SendKeys.Send(vbCr)
                Application.DoEvents()
            End If

            Dim oForm As New frmSelektArhDokr(sqlcmm, "C", resTek.GetStrRob("l-preglDok") & Me.lblImeKup.Text)

            oForm.ShowDialog()

            ' The selection is read before Close, since the dialog's properties are taken while it
            ' is still open.
            Dim selectiraDok As Boolean = oForm.DaliIzbral
            Dim selectirani_Dok As BazaArhDokumenti.ArhDokr_Vrska()
            If selectiraDok Then
                selectirani_Dok = oForm.OdbraniDokumenti
            End If
            oForm.Close()
            If selectiraDok AndAlso UBound(selectirani_Dok) >= 0 Then
                Izbrani_Dok = selectirani_Dok

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Without a customer code nothing is shown; otherwise the selection's result, or Nothing when
    ''' nothing was picked, is passed to NapolniArhDokrVrski, which ignores Nothing.
    ''' </summary>
    Private Sub cmdDajListaCFMA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDajListaCFMA.Click
        Dim selectirani_Dok As BazaArhDokumenti.ArhDokr_Vrska()
        If Me.txtSifra_Kup.Text.Trim() = "" Then
            Msg.Por("p-VnKomint")
            txtSifra_Kup.Focus()
        Else
            PrikaziCFMADok(Convert.ToInt32(Me.txtSifra_Kup.Text), selectirani_Dok, Konv.ObjVoDate(Me.txtDatumDok.Text))
            NapolniArhDokrVrski(selectirani_Dok)
        End If


    End Sub
    ''' <summary>
    ''' Nothing or an empty array returns at once, leaving both the grid and the object's links
    ''' unchanged.
    ''' </summary>
    Private Sub NapolniArhDokrVrski(ByVal arhDokrVrski() As BazaArhDokumenti.ArhDokr_Vrska)
        If arhDokrVrski Is Nothing OrElse UBound(arhDokrVrski) < 0 Then Exit Sub
        Dim i As Integer
        Me.lsvStavkiCFMA.PocniCrtanje()
        Me.lsvStavkiCFMA.BrisiLista()
        Dim Redica() As String
        For i = 0 To UBound(arhDokrVrski)

            Dim datNalog As String = ""
            ' A Datum_Nal equal to Konv.DefDatum is shown as an empty cell; any other date is
            ' formatted as dd/MM/yyyy.
            If arhDokrVrski(i).Datum_Nal <> Konv.DefDatum Then
                datNalog = Format(arhDokrVrski(i).Datum_Nal, "dd/MM/yyyy")
            End If

            Redica = New String() {Konv.IntVoStr(arhDokrVrski(i).Sifra_Oe), _
                Konv.IntVoStr(arhDokrVrski(i).Sifra_Dok), Konv.IntVoStr(arhDokrVrski(i).Broj_Dok), Konv.IntVoStr(arhDokrVrski(i).Sifra_Nal), _
                Konv.IntVoStr(arhDokrVrski(i).Broj_Nal), _
                Konv.ObjVoStr(datNalog)}
            Me.lsvStavkiCFMA.DodajRedica(Redica)
        Next
        Me.lsvStavkiCFMA.ZavrsiCrtanjeBezFokus()
        Me.lsvStavkiCFMA.PocniBezFokus()
        ' The array is stored on the object only after the grid has been filled from it.
        MojarhDokumenti.ArhDokrVrski = arhDokrVrski

    End Sub
    ''' <summary>
    ''' Opens the current attachment with its associated program; in FTP mode the local path is
    ''' used, otherwise the temp copy.
    ''' </summary>
    Private Sub wbPrikazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wbPrikazi.Click
        Try
            If MojarhDokumenti.ImaDrugiDokumenti Then
                Application.DoEvents()
                If daliFtp = "D" Then
                    System.Diagnostics.Process.Start(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokLocal)
                Else
                    System.Diagnostics.Process.Start(MojarhDokumenti.DrugiDokumenti(tekovenDok).PatekaDokTemp)
                End If
            End If
        Catch ex As Exception
            Msg.Por("PrikError") '"Ne moze da se otvori dokumentot"
        End Try
    End Sub
    '----------------------------------Function za da ja vrati goleminata na folder
    Public Function ZemiGolemina(ByVal DirPat As String _
    , Optional ByVal UkluciPodFolderi As Boolean = True) As Int64
        ' Adds up file sizes recursively in bytes; any failure, such as a missing folder, ends the
        ' count and returns what was summed so far.
        Dim DirInfo As DirectoryInfo
        Dim fInfo As FileInfo
        Dim IzSubfolder As DirectoryInfo
        Dim Golemina As Int64 = 0
        Try
            DirInfo = New DirectoryInfo(DirPat)
            For Each fInfo In DirInfo.GetFiles
                Golemina += fInfo.Length
            Next
            If UkluciPodFolderi Then
                For Each IzSubfolder In DirInfo.GetDirectories
                    Golemina += ZemiGolemina(IzSubfolder.FullName, True)
                Next
            End If
        Catch exc As Exception

        End Try
        Return Golemina
    End Function

    ''' <summary>
    ''' Clears the temp copies when the form is disposed; any error is ignored, because the form is
    ''' closing anyway.
    ''' </summary>
    Private Sub MaskArhDokumenti_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            If Directory.Exists(modPrv.PatekaExe & "ArhTempDoc\") Then
                Call IzbrisiSeOdTempFolder(modPrv.PatekaExe & "ArhTempDoc\", True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Passes the call on to UnvFunkcii and returns its result.
    ''' </summary>
    Public Function IzbrisiSeOdTempFolder(ByVal DirPat As String _
       , Optional ByVal UkluciPodFolderi As Boolean = True) As Boolean
        Return UnvFunkcii.IzbrisiSeOdTempFolder(DirPat, UkluciPodFolderi)
    End Function

    '#######################TUGA PRIVILEGII#########################

    Private listaPrivil As ArrayList

    ''' <summary>
    ''' One row of the user group's privileges: a business year and archive number, compared as
    ''' strings; listaPrivil keeps them boxed, so each read with CType gives a copy.
    ''' </summary>
    Private Structure ArhPrivil
        Dim DelovGod As String
        Dim ArhBroj As String
    End Structure

    ''' <summary>
    ''' Loads the privilege pairs for the current user group once; on any database error the list
    ''' stays empty, and ProveriPrivil then allows access only to db_owner.
    ''' </summary>
    Private Function PopolniPrivil() As Boolean
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim com As New System.Data.SqlClient.SqlCommand
        Dim Privil As ArhPrivil

        Try
            With com
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_ZemiPrivilOrgDok"
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_GrKor", Korisnik.OdrGrupaKorisnici))
                dr = .ExecuteReader
            End With

            With dr
                While .Read
                    Privil = New ArhPrivil
                    Privil.DelovGod = wArhiva5.Konv.ObjVoStr(!Delov_God)
                    Privil.ArhBroj = wArhiva5.Konv.ObjVoStr(!Arh_Broj)

                    listaPrivil.Add(Privil)
                End While

                .Close()
            End With
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Every entry for the year is applied in turn, so the last match wins: with entries for that
    ''' year with numbers "3" then "8", the field ends with "8".
    ''' </summary>
    Private Sub PonudiArhBrojZaDelovGod(ByVal DelovGod As String)
        Dim Privil As ArhPrivil
        If listaPrivil.Count > 0 Then
            Dim Prv As Object
            For Each Prv In listaPrivil
                Privil = CType(Prv, ArhPrivil)
                Dim a_Broj As String = Privil.ArhBroj
                Dim d_god As String = Privil.DelovGod

                If d_god = DelovGod Then

                    txtArhBroj.Text = a_Broj
                End If

            Next Prv

        End If
    End Sub

    ''' <summary>
    ''' If the list is empty and the group is "db_owner", access is allowed; if the list is empty
    ''' and the group is another, nothing can match and access is refused; if the list is not empty,
    ''' both year and number must match one entry exactly.
    ''' </summary>
    Private Function ProveriPrivil(ByVal delovgod As String, ByVal arhbroj As String) As Boolean
        Dim odgovor As Boolean = False
        Dim priv As ArhPrivil
        If listaPrivil.Count > 0 OrElse Korisnik.OdrGrupaKorisnici <> "db_owner" Then

            For Each priv In listaPrivil
                If priv.DelovGod = delovgod AndAlso priv.ArhBroj = arhbroj Then
                    odgovor = True
                End If
            Next

        Else : odgovor = True
        End If


        Return odgovor
    End Function

End Class
