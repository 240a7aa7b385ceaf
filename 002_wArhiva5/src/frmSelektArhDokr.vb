' Shows the rows returned by a caller-supplied SQL command as a list of archive documents and lets
' the user mark the ones to pick. The constructor fixes the kind ("C" or "A") and with it the
' column count. When the base form builds the screen, the column definitions are filled, the list
' is loaded from the command, and focus handlers are attached, in that order. The user marks a row
' with "+" or "." and clears it with "-" in the first column. On confirmation the marked rows are
' read back from the list cells into an array the caller gets through OdbraniDokumenti and
' DaliIzbral.
Option Strict Off
Option Explicit On 

Imports wvControls.SqlBaza
Imports wvControls.NumericTekst
Imports wArhiva5.BazaArhDokumenti
Imports System.Data.SqlClient

Partial Public Class frmSelektArhDokr

    ''' <summary>
    ''' One column definition. NapolniPolinja fills an array of these, and PopolniOdDobienCmd hands
    ''' each one to DodajKolona in array order.
    ''' </summary>
    Private Structure LstPole
        Dim ImePole As String 'вистинско име на полето
        Dim NaslovPole As String 'име кое го гледа корисникот
        Dim Sirina As Integer
        Dim txtPlovi As OpstTextBox
        Dim SkokajGo As Boolean 'змени ги ентер во тап
        Dim RutinaVlez As NasLstEd.VlezVoPole
        Dim RutinaIzlez As NasLstEd.IzlezOdPole
    End Structure

    ''' <summary>
    ''' Becomes True once a panel text box with the Pole_Enter1 handler gets focus, and from then on
    ''' MozePreviewNavig returns False; nothing here sets it back.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private WithEvents lsvMatic As NasLstEd
    Protected PorakaPregled As JaviPor

    ''' <summary>
    ''' Marked rows collected by IzvrsiObrabotka. The array grows one slot ahead of the count and is
    ''' cut to exactly wKolkuOdbrani entries when OdbraniDokumenti is read.
    ''' </summary>
    Private sOdbraniDok() As ArhDokr_Vrska
    Private wKolkuOdbrani As Integer = 0

    Private bDaliIzbral As Boolean = False
    ''' <summary>
    ''' Document kind given to the constructor: "C" selects the twelve-column layout and "A" sets
    ''' eight columns.
    ''' </summary>
    Private bKojVidDok As String = ""

    Private WithEvents txtPlus As New OpstTextBox

    ''' <summary>
    ''' Number format for the amount column, passed to txtIznos.PostaviFormat and used when the
    ''' amounts are turned to text.
    ''' </summary>
    Private fTxtIznos As String = ""
    Private txtSifra_Oe As New OpstTextBox
    Private txtSifra_Dok As New OpstTextBox
    Private txtBroj_Dok As New OpstTextBox
    Private txtDokument As New OpstTextBox
    Private txtDatum_Dok As New OpstTextBox
    Private txtOpis As New OpstTextBox
    Private txtSifra_Nal As New OpstTextBox
    Private txtBroj_Nal As New OpstTextBox
    Private txtDatum_Nal As New OpstTextBox
    Private txtNalog As New OpstTextBox

    Private txtIznos As New NumTextBox


    ''' <summary>
    ''' Column definitions, their count for the current kind, and the next free index while
    ''' LstPoleDodaj fills them.
    ''' </summary>
    Private sPolinja() As LstPole
    Private wKolkuPolinja As Integer
    Private wKoePole As Integer = 0
    Private bGotovCmd As SqlCommand

    Private pnlStavki As New Panel
    Private lblLegenda As New Label
    Private lblNaslov As New Label

    Public Sub New(ByVal GotovCmd As SqlCommand, ByVal OdKadeDok As String)
        MyBase.New("", "-")
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        bGotovCmd = GotovCmd
        bKojVidDok = OdKadeDok
        ' The count must match the number of LstPoleDodaj calls NapolniPolinja makes for the kind,
        ' because PopolniOdDobienCmd reads exactly this many entries.
        If bKojVidDok = "C" Then
            wKolkuPolinja = 12
        ElseIf bKojVidDok = "A" Then
            wKolkuPolinja = 8
        End If

    End Sub
    Public Sub New(ByVal GotovCmd As SqlCommand, ByVal OdKadeDok As String, ByVal DodatenTekst As String)
        Me.New(GotovCmd, OdKadeDok)
        bdodatenTekst = DodatenTekst
    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim fontGrid As New Font(TekProm.fontTekLat, 11)
        Dim fontGridNaslovi As New Font(TekProm.fontTekLat, 11)

        OpstiPodatociForma("", 350, TekProm.fontTekNum, 9, 600)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        GreskaProv.ContainerControl = Me

        NovBezGroup()
        Me.Controls.Add(lblLegenda)
        Me.Controls.Add(lblNaslov)
        pnlStavki.Location = New Point(5, 60)
        pnlStavki.Size = New System.Drawing.Size(850, 350)
        lsvMatic = New NasLstEd("lsvMatic", 1, 5, 830, 340, Nothing, True, fontGrid, fontGridNaslovi)
        lsvMatic.TabIndex = 0
        With lsvMatic
            .GridLines = True
            .MozeBrisenjeRed = False
        End With

        ' The column definitions must exist before the list is filled, and their text boxes must
        ' be in the panel before DodajHandleri scans it.
        NapolniPolinja()

        pnlStavki.Controls.Add(lsvMatic)
        Me.Controls.Add(pnlStavki)

        ' Runs before the rows are read, since the amount cells are formatted with fTxtIznos.
        PostaviNumFormat()

        PopolniOdTabela(bGotovCmd)

        ZavrsiNovBezGroup()
        DodajHandleri()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = 950

        PorakaPregled = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Prekin)

        lblLegenda.Text = resTek.GetStrRob("l-izborDokArh")
        lblLegenda.Font = New Font(TekProm.fontTekLat, 11)
        lblLegenda.Location = New Point(lsvMatic.Left, 40)
        lblLegenda.AutoSize = True

        lblNaslov.Text = bdodatenTekst
        lblNaslov.Font = New Font(TekProm.fontTekLat, 11)
        lblNaslov.AutoSize = True
        ' Centres the title on the 950-pixel form. For example, a label 200 pixels wide lands at
        ' 475 - 100 = 375.
        lblNaslov.Location = New Point(CInt((Me.Width / 2) - (lblNaslov.Width / 2)), 20)

        txtPlus.MaxLength = 1

    End Sub

    Private bdodatenTekst As String = ""

    Private bSakamClose As Boolean = False
    Private WithEvents bTimerClose As New Timer

    ''' <summary>
    ''' Closes the form from a timer tick rather than from inside the screen-building code. The
    ''' timer is stopped first so it fires once, and any error from closing is swallowed.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerClose.Tick
        bTimerClose.Enabled = False
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DodajHandleri()
        Dim ctlCntrl As Control
        For Each ctlCntrl In Me.pnlStavki.Controls
            If TypeOf ctlCntrl Is OpstTextBox Then
                AddHandler ctlCntrl.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False
        Return True
    End Function
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub PostaviNumFormat()
        txtIznos.PostaviFormat(2, 2, 10000000, fTxtIznos)
    End Sub

    ''' <summary>
    ''' Any error while reading is shown in a message box and otherwise swallowed, so building the
    ''' screen carries on.
    ''' </summary>
    Private Sub PopolniOdTabela(ByVal selCmd As SqlCommand)
        Try
            PopolniOdDobienCmd(selCmd)
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Defines the grid columns from sPolinja, then streams the command's rows into it. Each row
    ''' becomes a string array whose indexes follow the column order set in NapolniPolinja: 0 mark,
    ''' 1–3 hidden document keys, 4 shown document number, 5 date, 6 amount, 7 description, 8–9
    ''' hidden order keys, 10 order, 11 order date.
    ''' </summary>
    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlCommand)
        Dim rRed As SqlDataReader
        Dim bMatrica() As String

        Dim bImaRedici As Boolean

        With lsvMatic
            .PocniCrtanje()

            Dim i As Integer
            For i = 0 To wKolkuPolinja - 1
                .DodajKolona(sPolinja(i).ImePole, sPolinja(i).NaslovPole, _
                    sPolinja(i).txtPlovi, _
                    sPolinja(i).Sirina, sPolinja(i).SkokajGo, sPolinja(i).RutinaIzlez, sPolinja(i).RutinaVlez)

            Next
        End With

        ' ExecuteReader needs the command's connection already open. The reader is closed in the
        ' Finally block even if a row fails to convert.
        rRed = selCmd.ExecuteReader
        ReDim bMatrica(wKolkuPolinja)
        bImaRedici = False
        Try
        While rRed.Read = True
            bImaRedici = True

            ' Every row starts unmarked, and blank cells get a single space rather than an empty
            ' string.
            bMatrica(0) = " "
            bMatrica(1) = ObjVoStr(rRed.Item("Sifra_Oe")).Trim
            bMatrica(2) = ObjVoStr(rRed.Item("Sifra_Dok")).Trim
            bMatrica(3) = ObjVoStr(rRed.Item("Broj_Dok")).Trim
            ' The shown document number is built from the three raw parts, which stay in hidden
            ' columns so IzvrsiObrabotka can read them back.
            bMatrica(4) = UnvFormat.OeDokBroj(bMatrica(1), bMatrica(2), bMatrica(3))
            bMatrica(5) = Format(ObjVoDate(rRed.Item("Datum_Dok")), "dd/MM/yyyy")
            bMatrica(6) = ObjVoDec(rRed.Item("Iznos")).ToString(fTxtIznos)
            bMatrica(7) = ObjVoStr(rRed.Item("Opis"))
            bMatrica(8) = ObjVoStr(rRed.Item("Sifra_Nal")).Trim
            bMatrica(9) = ObjVoStr(rRed.Item("Broj_Nal")).Trim
            ' The order column joins code and number only when a number exists. For example, code
            ' "12" and number "345" give "12-345"; otherwise the cell stays blank.
            If bMatrica(9).Trim <> "" Then
                bMatrica(10) = bMatrica(8) & "-" & bMatrica(9)
            Else
                bMatrica(10) = " "
            End If
            ' The order date is converted only when the field is non-blank as text, so rows
            ' without one keep a blank date cell.
            If ObjVoStr(rRed.Item("Datum_Nal")).Trim <> "" Then
                bMatrica(11) = Format(ObjVoDate(rRed.Item("Datum_Nal")), "dd/MM/yyyy")
            Else
                bMatrica(11) = " "
            End If

            lsvMatic.DodajRedica(bMatrica)
        End While
        Finally
            rRed.Close()
        End Try
        rRed = Nothing
        lsvMatic.ZavrsiCrtanje()

        ' With no rows, the form closes 300 ms after the message through bTimerClose; otherwise
        ' editing starts in the list.
        If bImaRedici = False Then
            Msg.Por("NemaDok")
            bSakamClose = True
            bTimerClose.Interval = 300
            bTimerClose.Enabled = True
        Else
            lsvMatic.Pocni()
        End If
    End Sub

    Protected Overrides Function DaliMozePak() As Boolean

        Return False
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Walks the list rows, numbered from 1, and copies each row whose first cell is "+" into
    ''' sOdbraniDok. For kind "C", a row counts only when its hidden unit code is non-blank, and the
    ''' values are converted back from the cell texts.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim wSto As Integer
        Dim wBrojRed As Integer
        Dim txtPClick As String

        ' Only the counter is reset, so a repeat run overwrites the array from index 0.
        wKolkuOdbrani = 0
        wBrojRed = lsvMatic.BrojNaRedici
        For wSto = 1 To wBrojRed
            txtPClick = lsvMatic.Pole("plus", wSto)
            If txtPClick.Trim = "+" Then
                If bKojVidDok.Trim = "C" AndAlso lsvMatic.Pole("sifraoe", wSto).Trim <> "" Then
                    ReDim Preserve sOdbraniDok(wKolkuOdbrani + 1)
                    sOdbraniDok(wKolkuOdbrani).Sifra_Oe = ObjVoInt(lsvMatic.Pole("sifraoe", wSto))
                    sOdbraniDok(wKolkuOdbrani).Sifra_Dok = ObjVoInt(lsvMatic.Pole("sifradok", wSto))
                    sOdbraniDok(wKolkuOdbrani).Broj_Dok = ObjVoInt(lsvMatic.Pole("brojdok", wSto))
                    sOdbraniDok(wKolkuOdbrani).Datum_Dok = ObjVoDate(lsvMatic.Pole("datumdok", wSto))
                    sOdbraniDok(wKolkuOdbrani).Sifra_Nal = ObjVoInt(lsvMatic.Pole("sifranal", wSto))
                    sOdbraniDok(wKolkuOdbrani).Broj_Nal = ObjVoInt(lsvMatic.Pole("brojnal", wSto))
                    sOdbraniDok(wKolkuOdbrani).Datum_Nal = ObjVoDate(lsvMatic.Pole("datumnal", wSto))
                    sOdbraniDok(wKolkuOdbrani).Iznos = ObjVoDec(lsvMatic.Pole("iznos", wSto))
                    wKolkuOdbrani += 1
                ElseIf bKojVidDok.Trim = "A" AndAlso lsvMatic.Pole("Delov_God", wSto).Trim <> "" Then
                    ReDim Preserve sOdbraniDok(wKolkuOdbrani + 1)
                    wKolkuOdbrani += 1
                End If
            End If
        Next
        If wKolkuOdbrani > 0 Then
            bDaliIzbral = True
        End If

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.Close()
    End Sub

    Public ReadOnly Property OdbraniDokumenti() As ArhDokr_Vrska()
        Get
            ' Cuts the array to the counted rows; with a count of zero this gives an empty array.
            ReDim Preserve sOdbraniDok(wKolkuOdbrani - 1)
            Return sOdbraniDok
        End Get
    End Property

    Public ReadOnly Property DaliIzbral() As Boolean
        Get
            Return bDaliIzbral
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            ' Escape replaces the result with a one-element array of default values and closes
            ' without running IzvrsiObrabotka.
            ReDim sOdbraniDok(0)
            Me.Close()
        End If

    End Sub

    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim bPressKey As String

        bPressKey = e.KeyChar
        ' "+" or "." marks the row and "-" clears it, and each moves to the next row. Other keys
        ' go to the text box, which accepts one character.
        If bPressKey = "+" Or bPressKey = "." Then
            e.Handled = True
            txtPlus.Text = "+"
            lsvMatic.OdiVoNarednaRedica()
        ElseIf bPressKey = "-" Then
            e.Handled = True
            txtPlus.Text = ""
            lsvMatic.OdiVoNarednaRedica()
        End If
    End Sub

    Private Sub LstPoleDodaj(ByVal ImePole As String, ByVal naslovPole As String, ByVal sirina As Integer, _
            ByVal txtPlovi As OpstTextBox, _
            ByVal skokajGo As Boolean, ByVal rutinaVlez As NasLstEd.VlezVoPole, ByVal rutinaIzlez As NasLstEd.IzlezOdPole)

        ' Definitions beyond wKolkuPolinja are silently dropped. Each accepted one also puts its
        ' editor box in the panel, where DodajHandleri later finds it.
        If wKoePole < wKolkuPolinja Then
            sPolinja(wKoePole).ImePole = ImePole
            sPolinja(wKoePole).NaslovPole = naslovPole
            sPolinja(wKoePole).Sirina = sirina
            sPolinja(wKoePole).txtPlovi = txtPlovi

            sPolinja(wKoePole).SkokajGo = skokajGo
            sPolinja(wKoePole).RutinaVlez = rutinaVlez
            sPolinja(wKoePole).RutinaIzlez = rutinaIzlez
            pnlStavki.Controls.Add(txtPlovi)
            wKoePole += 1
        End If
    End Sub

    Private Sub NapolniPolinja()
        ' Gives wKolkuPolinja + 1 slots; for "C", the twelve calls below fill indexes 0 to 11.
        ReDim Preserve sPolinja(wKolkuPolinja)
        wKoePole = 0

        LstPoleDodaj("plus", resTek.GetStrRob("m-izberi"), 70, txtPlus, False, Nothing, Nothing)

        If bKojVidDok = "C" Then
            ' Width-0 columns hold the raw keys. They are not visible, but IzvrsiObrabotka reads
            ' them by name.
            LstPoleDodaj("sifraoe", "", 0, txtSifra_Oe, True, Nothing, Nothing)
            LstPoleDodaj("sifradok", "", 0, txtSifra_Dok, True, Nothing, Nothing)
            LstPoleDodaj("brojdok", "", 0, txtBroj_Dok, True, Nothing, Nothing)

            LstPoleDodaj("dokument", resTek.GetStrRob("m-dokument"), 90, txtDokument, True, Nothing, Nothing)
            LstPoleDodaj("datumdok", resTek.GetStrRob("m-datumdok"), 100, txtDatum_Dok, True, Nothing, Nothing)
            LstPoleDodaj("iznos", resTek.GetStrRob("sto"), 90, txtIznos, True, Nothing, Nothing)
            LstPoleDodaj("opis", resTek.GetStrRob("m-opis"), 170, txtOpis, True, Nothing, Nothing)

            LstPoleDodaj("sifranal", "", 0, txtSifra_Nal, True, Nothing, Nothing)
            LstPoleDodaj("brojnal", "", 0, txtBroj_Nal, True, Nothing, Nothing)
            LstPoleDodaj("nalog", resTek.GetStrRob("m-nalog"), 90, txtNalog, True, Nothing, Nothing)
            LstPoleDodaj("datumnal", resTek.GetStrRob("p-datum") & " " & resTek.GetStrRob("m-nalog"), 100, txtDatum_Nal, True, Nothing, Nothing)
        ElseIf bKojVidDok = "A" Then

        End If
    End Sub

End Class
