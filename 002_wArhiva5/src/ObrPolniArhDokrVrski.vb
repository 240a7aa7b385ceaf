''' <summary>
''' A form that takes documents from a date range and writes a numbered archive record for each one,
''' all in one SQL transaction. Filled filter boxes first drive ZemiKonfArh, which loads
''' configuration rows into LKonfArh. PrefDokVoArh then walks those rows and, for each, calls
''' ZemiDokZaArh to read the matching documents. Each document gets a business year, an archive
''' number from SledenArhBroj, a sub-number from SledenBrojPodBroevi and a validity date from
''' PodiGniArhPodVidDok. ZauvajArhDokumenti and ZauvajArhDokrVrska then write it. All commands share
''' the connection cn, and progress and errors are appended to TekstPoraki.
''' </summary>
Public Class ObrPolniArhDokrVrski

    Public Sub New(ByVal AktMoznost As String)
        ' Passes an empty first argument and AktMoznost to the base constructor before the
        ' designer controls are created.
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the filter screen as one group on the left panel. The two date boxes bound the
    ''' document query. The OE box filters both the configuration and the document queries. The
    ''' group, document and order-code boxes filter only the configuration query; the document query
    ''' takes those codes from each configuration row instead.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 5 * 96, TekProm.fontTekNum, 9, 880)

        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        DodPole("m-datumod", 8, lblDatumOD, txtDatumOd)
        ' Places the end date to the right of the start date; these become @DatumOd and @DatumDo
        ' in ZemiDokZaArh.
        DodPoleDesnoTxt(1, 8, lblDatumDO, txtDatumDO)
        DodPoleOpis("m-oe", 6, lblSifra_Oe, txtSifra_Oe, lblImeSifra_OE, 10)
        DodPoleOpis("p-gr_orged", 3, lblSifGrOe, txtSifGrOe, lblImeGrOe, 30)
        DodPoleOpis("p-SifraDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleOpis("p-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)

        ZavrsiGroup(400)
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' Enlarges the message box that collects every progress and error line written during
        ' processing, and gives it focus.
        TekstPoraki.Height = 150
        Me.ActiveControl = TekstPoraki
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Runs the whole archiving pass. The outcome text is appended after whatever messages
    ''' PrefDokVoArh already wrote, and a failure also turns the box red.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If PrefDokVoArh() Then
            TekstPoraki.Text &= "Postapkata e uspesno zavrsena"
        Else
            TekstPoraki.Text &= "Greska"
            TekstPoraki.BackColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' One configuration row. A zero DelovGod or ArhBroj means the value is worked out per document
    ''' in PrefDokVoArh rather than fixed.
    ''' </summary>
    Private Structure KonfArh
        Dim SifGrOe As String
        Dim Sifra_Dok As Integer
        Dim Sifra_Nal As Integer
        Dim DelovGod As Integer
        Dim ArhBroj As Integer
        Dim SifPodVidDok As String
    End Structure

    ''' <summary>
    ''' Replaced on every ZemiKonfArh call and iterated by PrefDokVoArh; an empty array makes the
    ''' pass do nothing and still commit.
    ''' </summary>
    Private LKonfArh() As KonfArh

    ''' <summary>
    ''' Adds a parameter only for each filter box that has text, so an empty box leaves that
    ''' argument out of the call. Returns False on any exception; in that case LKonfArh may hold
    ''' only the rows read so far, but PrefDokVoArh then stops before using it.
    ''' </summary>
    Private Function ZemiKonfArh() As Boolean

        Dim LRead As SqlClient.SqlDataReader

        Dim LCmd As New SqlClient.SqlCommand

        ZemiKonfArh = True

        Try
            With LCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_PodigniKonfArh"

                If txtSifra_Oe.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoStr(txtSifra_Oe.Text)))
                End If
                If txtSifGrOe.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", ObjVoStr(txtSifGrOe.Text)))
                End If
                If txtSifDok.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", ObjVoStr(txtSifDok.Text)))
                End If
                If txtSifNal.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", ObjVoStr(txtSifNal.Text)))
                End If

                LRead = .ExecuteReader

            End With

            ' An upper bound of -1 gives an empty array, so zero rows leave a valid array that For
            ' Each skips.
            ReDim LKonfArh(-1)
            Dim LNum As Integer = 0

            With LRead
                While .Read
                    ReDim Preserve LKonfArh(LNum + 1)

                    LKonfArh(LNum).SifGrOe = ObjVoStr(.Item("Sif_GrOrg"))
                    LKonfArh(LNum).Sifra_Dok = ObjVoInt(.Item("Sifra_Dok"))
                    LKonfArh(LNum).Sifra_Nal = ObjVoInt(.Item("Sifra_Nal"))
                    LKonfArh(LNum).DelovGod = ObjVoInt(.Item("Delov_God"))
                    LKonfArh(LNum).ArhBroj = ObjVoInt(.Item("Arh_Broj"))
                    LKonfArh(LNum).SifPodVidDok = ObjVoStr(.Item("Sif_PodVid"))
                    LNum += 1
                End While
                ReDim Preserve LKonfArh(LNum - 1)
                .Close()
            End With

        Catch
            ' If ExecuteReader itself failed, LRead is still Nothing, so the Close below throws
            ' and the inner Try swallows it.
            ZemiKonfArh = False
            Try
                LRead.Close()
            Catch ex As Exception

            End Try
        End Try
    End Function

    ''' <summary>
    ''' One document row to archive; the amount comes from the Toc200 column and the year from
    ''' Godina.
    ''' </summary>
    Private Structure MojDokr
        Dim Sifra_Oe As Integer
        Dim Sifra_Dok As Integer
        Dim Broj_Dok As Integer
        Dim GodinaDok As Integer
        Dim Sifra_Kup As String
        Dim Opis As String
        Dim IdentifBr As String
        Dim Datum_Dok As Date
        Dim IznosDok As Decimal
    End Structure
    ''' <summary>
    ''' Fills MojDok by reference with documents in the date range, filtered by the OE box and by
    ''' the configuration row's codes. An empty or "0" group and zero document or order codes add no
    ''' filter. The command is enlisted in SqlTrans because cn already has an open transaction when
    ''' this runs. On failure it returns False and writes a message, and the caller skips only this
    ''' configuration row.
    ''' </summary>
    Private Function ZemiDokZaArh(ByVal SqlTrans As SqlClient.SqlTransaction, ByRef MojDok() As MojDokr, ByVal pSifGrOe As String, ByVal pSifra_Dok As Integer, ByVal pSifra_Nal As Integer) As Boolean
        Dim LRead As SqlClient.SqlDataReader
        Dim LCmd As New SqlClient.SqlCommand
        Dim Broj As Integer = 0
        ZemiDokZaArh = True

        ' Starts empty so that a failed read hands the caller an empty array.
        ReDim MojDok(-1)

        Try
            LRead.Close()
        Catch ex As Exception

        End Try

        Try
            With LCmd
                .Connection = cn
                .Transaction = SqlTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_DajListaDokrZaArh"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", ObjVoDate(txtDatumOd.Value)))
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", ObjVoDate(txtDatumDO.Value)))
                If txtSifra_Oe.Text <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoStr(txtSifra_Oe.Text)))
                If pSifGrOe <> "" AndAlso pSifGrOe <> "0" Then .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", ObjVoStr(pSifGrOe)))
                ' The numeric codes are sent as text through ObjVoStr.
                If pSifra_Dok <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", ObjVoStr(pSifra_Dok)))
                If pSifra_Nal <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", ObjVoStr(pSifra_Nal)))

                'citanje vo mojata strukta

                LRead = .ExecuteReader()
            End With

            With LRead
                While .Read()
                    ReDim Preserve MojDok(Broj + 1)
                    With MojDok(Broj)
                        .Sifra_Oe = ObjVoInt(LRead.Item("Sifra_OE"))
                        .Sifra_Dok = ObjVoInt(LRead.Item("Sifra_Dok"))
                        .Broj_Dok = ObjVoInt(LRead.Item("Broj_Dok"))
                        .Datum_Dok = ObjVoDate(LRead.Item("Datum_Dok"))
                        .Sifra_Kup = ObjVoStr(LRead.Item("Sifra_Kup"))
                        .IznosDok = ObjVoDec(LRead.Item("Toc200"))
                        .Opis = ObjVoStr(LRead.Item("Opis"))
                        .IdentifBr = ObjVoStr(LRead.Item("Identif_Br"))
                        .GodinaDok = ObjVoInt(LRead.Item("Godina"))
                    End With
                    Broj += 1
                End While

                ReDim Preserve MojDok(Broj - 1)
                .Close()
            End With

        Catch
            Try
                LRead.Close()
            Catch ex As Exception

            End Try
            ' Read failures are reported here and do not throw, so the transaction in PrefDokVoArh
            ' continues with the next configuration row.
            ZemiDokZaArh = False
            TekstPoraki.Text &= "Greska pri citanje dokumenti"
        End Try
    End Function
    ''' <summary>
    ''' Returns False without opening a transaction when the configuration cannot be loaded.
    ''' Otherwise every archive insert for every configuration row shares one transaction. It
    ''' commits only if the whole loop finishes, and any exception from a write rolls all of them
    ''' back.
    ''' </summary>
    Private Function PrefDokVoArh() As Boolean
        'zemi gi konfiguracionite podatoci
        PrefDokVoArh = True

        If ZemiKonfArh() Then
            TekstPoraki.Text &= "Uspesno prevzemeni konfiguracii"
        Else
            TekstPoraki.Text &= "Ne se prevzemeni konfiguracii"
            PrefDokVoArh = False
        End If

        If PrefDokVoArh Then
            ' Every later command sets Transaction to SqlTrans, because SqlClient refuses commands
            ' on a connection with a pending local transaction unless they are enlisted in it.
            Dim SqlTrans As SqlClient.SqlTransaction = cn.BeginTransaction
            Try
                Dim K As KonfArh

                For Each K In LKonfArh
                    Dim MojDok() As MojDokr

                    ReDim MojDok(-1)

                    ' A False result skips this configuration row's documents but does not stop
                    ' the loop.
                    If ZemiDokZaArh(SqlTrans, MojDok, K.SifGrOe, K.Sifra_Dok, K.Sifra_Nal) Then

                        Dim M As MojDokr
                        For Each M In MojDok
                            Dim DelovenGod As Integer = 0
                            'Utvrdi Delov Go
                            If K.DelovGod <> 0 Then
                                ' A nonzero year in the configuration overrides the document's own
                                ' year for every document of this row.
                                DelovenGod = K.DelovGod
                            Else
                                DelovenGod = M.GodinaDok
                            End If
                            'arh Broj
                            Dim ArhBroj As Integer = 0
                            ' With no fixed number in the configuration, each document gets the
                            ' next number for its year, so separate documents get separate
                            ' numbers. With a fixed number, all documents of the row share it and
                            ' differ only by the sub-number below.
                            If K.ArhBroj = 0 Then
                                ArhBroj = SledenArhBroj(SqlTrans, DelovenGod)
                            Else
                                ArhBroj = (K.ArhBroj)
                            End If
                            'PodBroevi
                            Dim PodBrojDok As Integer = 0

                            ' Next sub-number within the year and archive number pair; this is 0
                            ' when either of them is 0.
                            PodBrojDok = SledenBrojPodBroevi(SqlTrans, DelovenGod, ArhBroj)

                            'predmet
                            Dim pPredmet As String
                            Dim pDatumArh As Date
                            Dim pVaznostArh As Date
                            Dim pIme_Lice As String
                            Dim pSif_ArhPodVid As String
                            Dim pTraenDok As String
                            Dim pPatekaDok As String

                            pPredmet = ""
                            pIme_Lice = ""
                            pDatumArh = Date.Today
                            pSif_ArhPodVid = ""
                            ' An empty configuration sub-type stays empty and is later sent as
                            ' NULL.
                            If K.SifPodVidDok <> "" Then pSif_ArhPodVid = K.SifPodVidDok
                            pPatekaDok = ""
                            pVaznostArh = ObjVoDate("01/01/2000")
                            ' Validity is today plus the whole years returned for the sub-type. A
                            ' duration of 5 gives today plus five years, while a lookup error or
                            ' failed call returns 0 and gives today.
                            pVaznostArh = Date.Today.AddYears(PodiGniArhPodVidDok(SqlTrans, pSif_ArhPodVid))
                            pTraenDok = "N"
                            ' Documents lacking an OE, document code or document number are
                            ' skipped with no message and consume no row, although their numbers
                            ' were already requested above.
                            If M.Sifra_Oe <> 0 AndAlso M.Sifra_Dok <> 0 AndAlso M.Broj_Dok <> 0 Then

                                'zacuvaj go vo baza

                                ZauvajArhDokumenti(SqlTrans, DelovenGod, ArhBroj, PodBrojDok, pPredmet, ObjVoDate(M.Datum_Dok), M.Sifra_Kup, pIme_Lice, M.Broj_Dok, ObjVoStr(M.Sifra_Oe), ObjVoDate(pDatumArh), pSif_ArhPodVid, "", M.IznosDok, "", pTraenDok, pPatekaDok, pVaznostArh)
                                ' Links the document's OE, code and number to the archive year,
                                ' number and sub-number just written, inside the same transaction.
                                ZauvajArhDokrVrska(SqlTrans, DelovenGod, ArhBroj, PodBrojDok, M.Sifra_Oe, M.Sifra_Dok, M.Broj_Dok)
                                ' For OE 3, document 12, number 45, archive number 7 and
                                ' sub-number 1 this appends " Dokument :3-12/45Arhivski dokument
                                ' :" followed by the year, "-7/1".
                                TekstPoraki.Text &= " Dokument :" & ObjVoStr(M.Sifra_Oe) & "-" & ObjVoStr(M.Sifra_Dok) & "/" & ObjVoStr(M.Broj_Dok) & "Arhivski dokument : " & ObjVoStr(DelovenGod) & "-" & ObjVoStr(ArhBroj) & "/" & ObjVoStr(PodBrojDok)

                            End If

                        Next

                    End If
                Next

                'Vistinska transakcija e zapateno
                SqlTrans.Commit()

            Catch Exc As Exception
                'greskata da se ispise vo slucaoj da ja vrakja nastanata greska.
                PrefDokVoArh = False
                ' Reports the first failing write both in a message box and in the text box before
                ' rolling back everything done in this pass.
                MessageBox.Show(Exc.Message)
                TekstPoraki.Text &= Exc.Message
                Try
                    ' A rollback that itself fails is swallowed, so the function still returns
                    ' False normally.
                    SqlTrans.Rollback()
                Catch ex As Exception

                End Try

            End Try
        End If
        Return PrefDokVoArh

    End Function
    Public Function SledenArhBroj(ByVal SqlTrans As SqlClient.SqlTransaction, ByVal Delov_God As Integer) As Integer

        Dim pSqlCmd As New SqlClient.SqlCommand
        Dim LGreska As Integer

        If Delov_God = 0 Then Return 0
        Try

            With pSqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .Transaction = SqlTrans
                .CommandText = "arh_NajdiSleden_ArhBroj"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Delov_God))
                .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", SqlDbType.Int))
                .Parameters("@Arh_Broj").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ' The ReturnValue parameter receives the procedure's RETURN status, not a result
                ' row.
                LGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If LGreska = 0 Then
                    ' Ne postoi greska,
                    SledenArhBroj = ObjVoInt(.Parameters("@Arh_broj").Value) + 1
                Else
                    SledenArhBroj = 1
                End If

            End With
        Catch err As Exception
            SledenArhBroj = 1
        End Try
    End Function
    Public Function SledenBrojPodBroevi(ByVal SqlTrans As SqlClient.SqlTransaction, ByVal Delov_God As Integer, ByVal Arh_Broj As Integer) As Integer

        Dim pSqlCmd As New SqlClient.SqlCommand
        Dim LGreska As Integer

        If Not (Delov_God <> 0 AndAlso Arh_Broj <> 0) Then Return 0

        Try

            With pSqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_NajdiSleden_PodBroj"
                .Transaction = SqlTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Delov_God))
                .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Arh_Broj))
                .Parameters.Add(New SqlClient.SqlParameter("@PodBroevi", SqlDbType.Int))
                .Parameters("@PodBroevi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                LGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If LGreska = 0 Then
                    ' Ne postoi greska,
                    SledenBrojPodBroevi = ObjVoInt(.Parameters("@PodBroevi").Value) + 1
                Else
                    SledenBrojPodBroevi = 1
                End If

            End With
        Catch err As Exception
            SledenBrojPodBroevi = 1
        End Try
    End Function
    ''' <summary>
    ''' Writes one archive record in SqlTrans. Empty optional strings are sent as DBNull through
    ''' IIf, while Ime_Lice and TraenDok are sent as given. There is no Try here, so a failed insert
    ''' throws into PrefDokVoArh and rolls back the whole pass.
    ''' </summary>
    Protected Sub ZauvajArhDokumenti(ByVal SqlTrans As SqlClient.SqlTransaction, ByVal Delov_God As Integer, ByVal Arh_Broj As Integer, ByVal Podbroevi As Integer, ByVal Predmet As String, ByVal Datum_Dok As Date, ByVal Sifra_Kup As String, ByVal Ime_Lice As String, ByVal BrojDok As Integer, ByVal Sifra_Oe As String, ByVal Datum_Arh As Date, ByVal Sif_ArhPodVidDok As String, ByVal Br_Lista_Dok As String, ByVal Iznos_Dok As Decimal, ByVal Sif_SostDok As String, ByVal TraenDok As String, ByVal PatekaDok As String, ByVal Vaznost_Dok As Date)
        Dim SqlCmd As New SqlClient.SqlCommand
        With SqlCmd
            .CommandText = "arh_ZacuvajArhDokumenti"
            .Connection = cn
            .Transaction = SqlTrans
            .CommandType = CommandType.StoredProcedure

            With .Parameters
                .Clear()
                .Add(New SqlClient.SqlParameter("@Delov_God", Delov_God))
                .Add(New SqlClient.SqlParameter("@Arh_Broj", Arh_Broj))
                .Add(New SqlClient.SqlParameter("@PodBroevi", Podbroevi))
                .Add(New SqlClient.SqlParameter("@Predmet", IIf(Predmet = "", DBNull.Value, Predmet)))
                .Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_Dok))
                .Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))
                .Add(New SqlClient.SqlParameter("@Ime_Lice", Ime_Lice))
                .Add(New SqlClient.SqlParameter("@BrojDok", BrojDok))
                .Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Sifra_Oe)))
                .Add(New SqlClient.SqlParameter("@Datum_Arh", Datum_Arh))
                .Add(New SqlClient.SqlParameter("@Sif_PodVid", IIf(Sif_ArhPodVidDok = "", DBNull.Value, Sif_ArhPodVidDok)))
                .Add(New SqlClient.SqlParameter("@Br_Lista_Dok", IIf(Br_Lista_Dok = "", DBNull.Value, Br_Lista_Dok)))
                .Add(New SqlClient.SqlParameter("@Iznos_Dok", Iznos_Dok))
                .Add(New SqlClient.SqlParameter("@Sif_SostDok", IIf(Sif_SostDok = "", DBNull.Value, Sif_SostDok)))
                .Add(New SqlClient.SqlParameter("@Traen_Dok", TraenDok))
                .Add(New SqlClient.SqlParameter("@PatekaDok", IIf(PatekaDok = "", DBNull.Value, PatekaDok)))
                ' A validity date equal to the value TxtVoDate parses from "1/1/2000" is stored as
                ' NULL instead of as that date.
                .Add(New SqlClient.SqlParameter("@Vaznost_Dok", IIf(Vaznost_Dok = TxtVoDate("1/1/2000"), DBNull.Value, Vaznost_Dok)))
            End With
            .ExecuteNonQuery()
        End With
    End Sub
    ''' <summary>
    ''' Writes the document-to-archive link with explicitly Int-typed parameters. It always returns
    ''' True, because a failure surfaces as an exception instead.
    ''' </summary>
    Private Function ZauvajArhDokrVrska(ByVal SqlTrans As SqlClient.SqlTransaction, ByVal Delov_God As Integer, ByVal Arh_Broj As Integer, ByVal Podbroevi As Integer, ByVal sifra_oe As Integer, ByVal Sifra_Dok As Integer, ByVal Broj_Dok As Integer) As Boolean
        Dim SqlCmd As New SqlClient.SqlCommand
        With SqlCmd
            .CommandText = "arh_ZacuvajDokrVrska"
            .Connection = cn
            .Transaction = SqlTrans
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Delov_God))
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Arh_Broj))
            .Parameters.Add(New SqlClient.SqlParameter("@PodBroevi", Podbroevi))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SqlDbType.Int))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SqlDbType.Int))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
            .Parameters("@Sifra_Oe").Value = sifra_oe
            .Parameters("@Sifra_Dok").Value = Sifra_Dok
            .Parameters("@Broj_Dok").Value = Broj_Dok

            .ExecuteNonQuery()

        End With
        Return True
    End Function
    Public Function PodiGniArhPodVidDok(ByVal SqlTrans As SqlClient.SqlTransaction, ByVal Sif_PodVidDok As String) As Integer
        Dim pSqlCmd As New SqlClient.SqlCommand
        Dim LGreska As Integer

        Try
            With pSqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_ZemiTrajnostDok"
                .Transaction = SqlTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodVidDok", Sif_PodVidDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Trajnost", SqlDbType.Int))
                .Parameters("@Trajnost").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                LGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If LGreska = 0 Then
                    ' Ne postoi greska,
                    PodiGniArhPodVidDok = ObjVoInt(.Parameters("@Trajnost").Value)
                Else
                    PodiGniArhPodVidDok = 0
                End If

            End With
        Catch err As Exception
            PodiGniArhPodVidDok = 0
        End Try
    End Function

End Class
