' Lets the user review and correct the codes recorded for one worker over a date range. The show
' button loads rows from pl_PodigniViIzlRab into an editable grid of date-time, code and a hidden
' change flag that starts at "N". Entering and leaving the code cell compares the old and new
' values and sets the flag to "D" when they differ. Processing then walks the grid and sends only
' flagged rows to pl_IzmeniVlIzlRab. It uses the worker code in the field at that moment, so the
' code must not change between showing and processing.
Imports System.Data.SqlClient

Public Class ObrPopraviVlIzl
    Inherits wArhiva5.ObrOpst

    ''' <summary>
    ''' True while the grid's code editor has focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New Button
    Private lblDatOd As New Label
    Private txtDatOd As New DatumTextBox     'OpstTextBox
    Private lblDatDo As New Label
    Private txtDatDo As New DatumTextBox     'OpstTextBox
    Private lblSifra_Rab As New Label
    Private lblImeRab As New Label
    Private WithEvents txtSifra_Rab As New TugaSifra("Rabotnik", 6, _
        lblImeRab, GreskaProv, True)
    Private lblOpisKodovi As New Label
    Private WithEvents lstStavki As NasLstEd
    Private txtDatumVreme As New OpstTextBox
    Private WithEvents txtKod As New StrTextBox(1, "DZIV", False, Nothing)
    Private WithEvents txtCepnat As New StrTextBox(1, "DN", False, Nothing)
    ''' <summary>
    ''' The code cell's value, captured when editing starts and compared when the cell is left.
    ''' </summary>
    Private bBese As String
    Private lblSifZa As New Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "POPRAVKA NA PODATOCI ZA VLEZ / IZLEZ"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim pmfntStrip As Font
        pmfntStrip = New Font(TekProm.fontTekNum, 10)
        Dim tfntStrip As Font
        tfntStrip = New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 1280)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        DodPoleOpis("m-sifrab", 6, lblSifra_Rab, txtSifra_Rab, lblImeRab, 30)

        DodPole("m-datumod", 8, lblDatOd, txtDatOd)
        DodPole("m-datumdo", 8, lblDatDo, txtDatDo)

        DodPoleDesnoBezLbl(8, cmdPrik, lblSifZa, 10)

        DodLabela("m-kodvlizl", lblOpisKodovi)
        ZavrsiGroup(500)

        lstStavki = New NasLstEd("m-izmvlizl", 15, lblOpisKodovi.Top + 70, 500, 200, Nothing, True, pmfntStrip, tfntStrip)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("datvre", resTek.GetString("m-datvre"), txtDatumVreme, 150, True, Nothing)
            .DodajKolona("kod", resTek.GetString("m-kod"), txtKod, 50, False, AddressOf Kod_Izlez, AddressOf Kod_Enter)
            ' The zero-width "cepnat" column keeps the per-row change flag out of sight;
            ' PromeniVlIzl reads it to choose which rows to save.
            .DodajKolona("cepnat", "cepnat", txtCepnat, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' Focus on the processing or exit button clears bGridAktiven; focus on the code editor
            ' sets it.
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstStavki, txtDatumVreme, txtKod, txtCepnat})

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Private Sub DodajHandleri()
        AddHandler cmdObrabotka.Enter, AddressOf Pole_Enter
        AddHandler cmdKraj.Enter, AddressOf Pole_Enter
        AddHandler txtKod.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function Kod_Enter() As Boolean
        Me.bBese = lstStavki.Pole("kod")
        Return True
    End Function

    ''' <summary>
    ''' Example: a row loaded with code "I" and edited to "Z" gets flag "D". Editing it back to "I"
    ''' still leaves "D", since the comparison is against the value at the latest entry and nothing
    ''' resets the flag to "N".
    ''' </summary>
    Private Function Kod_Izlez() As Boolean
        If Not txtKod.Text = bBese Then
            txtCepnat.Text = "D"
        End If
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Rab
        ' The form width follows the group box plus a 50-pixel margin.
        Me.Width = grboxOsn.Width + 50

        lstStavki.MozeBrisenjeRed = False

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height -= 60
            .Width = 500
            .Left += 5
        End With

        With cmdPrik
            .Left += 170
            .Text = resTek.GetString("m-prikazi")
            .BringToFront()
            ' Po datumite (BringToFront go stava pred niv vo redot na Enter/Tab).
            .TabIndex = 1
        End With

        txtSifra_Rab.VoForma = Me
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while the code editor is the last focused part of the
        ' grid.
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Me.cmdObrabotka.Enabled = False

        ' An empty worker code only posts a prompt; no rows are sent.
        If txtSifra_Rab.Text = "" Then
            TekstPoraki.Text = "Vnesi " + resTek.GetString("m-sifrab")
        Else
            PromeniVlIzl(txtSifra_Rab.Text)
        End If

        ' Focus returns to the worker field after either branch.
        Me.ActiveControl = txtSifra_Rab
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Rows are numbered from 1 to BrojNaRedici. Each row flagged "D" becomes its own call with the
    ''' worker code, the row's date-time and its code. Example: five rows with rows 2 and 4 edited
    ''' give two calls and "VNESENI SE 2 DOKUMENTI".
    ''' </summary>
    Private Sub PromeniVlIzl(ByVal pSifRab As String)
        Dim lBrRedici, lRed, lPrekin As Int32
        Dim Semafor As Int32 = 0
        lPrekin = 0

        Dim SQL As New SqlClient.SqlCommand

        With SQL
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "pl_IzmeniVlIzlRab"
        End With

        Try

            lBrRedici = lstStavki.BrojNaRedici
            For lRed = 1 To lBrRedici
                With SQL
                    If lstStavki.Pole("cepnat", lRed) = "D" Then
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Rab", pSifRab))
                        ' The date column holds text written by Convert.ToString in cmdPrik_Click,
                        ' so it is parsed back here; text that does not convert throws into the
                        ' failure branch.
                        .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(lstStavki.Pole("datvre", lRed))))
                        .Parameters.Add(New SqlParameter("@Kod", lstStavki.Pole("kod", lRed)))
                        ' Each call runs at once with no transaction, so rows sent before an
                        ' exception stay saved.
                        .ExecuteNonQuery()
                        Semafor += 1
                    End If
                End With
            Next

            With TekstPoraki
                ' The summary is appended to whatever the message area already holds rather than
                ' replacing it.
                .Text &= "VNESENI SE " + Semafor.ToString + " DOKUMENTI " + vbCrLf

                If lPrekin > 0 Then
                    .Text &= "POSTAPKATA ZAVRSI SO PROBLEMI"
                Else
                    .Text &= resTek.GetString("uspesno")
                End If
            End With
        Catch ex As Exception
            ' On failure the message area is replaced by the failure text on a red background.
            TekstPoraki.Text = resTek.GetString("neuspesno")
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    Private Sub OdPocetok()
        lstStavki.BrisiLista()
        txtSifra_Rab.Text = ""
    End Sub

    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Dim SQL As New SqlCommand
        Dim Redr As SqlDataReader
        ' PocniCrtanje before clearing and ZavrsiCrtanjeBezFokus after filling bracket the reload,
        ' as the begin and end calls do when the grid is first built.
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        Try
            With SQL
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "pl_PodigniViIzlRab"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Rab", txtSifra_Rab.Text))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                Redr = .ExecuteReader

                Dim s() As String
                With Redr
                    While .Read
                        ' A fresh three-element array per row, in column order datvre, kod,
                        ' cepnat; the flag starts at "N" so unedited rows are skipped on save.
                        ReDim s(2)
                        s(0) = Convert.ToString(.Item("Datum"))
                        s(1) = ObjVoStr(.Item("Kod"))
                        s(2) = "N"
                        lstStavki.DodajRedica(s)
                    End While
                    ' The reader is closed before the grid is finished, so the connection is free
                    ' for the save commands.
                    .Close()
                End With
                ' One argument-less DodajRedica follows the loaded rows, matching the initial
                ' build in NacrtajEkran.
                lstStavki.DodajRedica()
                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
