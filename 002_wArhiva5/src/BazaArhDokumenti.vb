' Holds one archive document in memory, identified by the three key parts Delov_God, Arh_Broj and
' PodBroevi, and maps it to stored procedures through the overridden hooks of BazaOpstObj. A row
' read from the database lands in the fields through Smesti, and the properties and arrays carry
' the user's changes back out through the parameters built by ParamKluc and ParamOpst. Around the
' main row, three side parts are loaded, saved and deleted with it: a scanned image, attached
' files and links to other documents. Attached files sit either in the database as bytes or, in
' FTP mode, on an FTP server with only their address stored.
Imports System.Data.sqlclient
Imports Microsoft.Office.Interop
Imports wArhiva5.Utilities.FTP

''' <summary>
''' Set DaliPodigniSlika, DaliPodigniBrowser, DaliPodigniDokrVrska, PatekaExe, Username and Password
''' before assigning the key, because the key setters load the record at once and the load reads
''' those values. DaliPodigniSlika and DaliPodigniBrowser exclude each other in PodigniDodatno and
''' DodatnoBrisi, with the image taking precedence.
''' </summary>
Public Class BazaArhDokumenti
    Inherits BazaOpstObj

#Region " Definicija na struktura "
    ''' <summary>
    ''' One attached file. PatekaDokLocal is the file's disk path, or the path stored in the
    ''' database for an entry kept there; PodatokDok holds its bytes; PatekaDokTemp gets the same
    ''' value as PatekaDokLocal from the add and download methods.
    ''' </summary>
    Public Structure ArhDokument
        Dim PatekaDokLocal As String
        Dim PatekaDokWeb As String
        Dim PodatokDok As Byte()
        Dim PatekaDokTemp As String
        Dim PatekaFTP As String
    End Structure
    ''' <summary>
    ''' A link from this archive record to another document. ZauvajArhDokrVrska stores only
    ''' Sifra_Oe, Sifra_Dok and Broj_Dok; the other fields are filled on load by PodigniArhDokrVrska
    ''' from the returned columns, except Opis, Datum_Arh and Predmet, which no method here sets.
    ''' </summary>
    Public Structure ArhDokr_Vrska
        Dim Sifra_Oe As Integer
        Dim Sifra_Dok As Integer
        Dim Broj_Dok As Integer
        Dim Datum_Dok As Date
        Dim Sifra_Kup As Integer
        Dim ImeKup As String
        Dim Opis As String
        Dim Iznos As Decimal
        'Nalog vo koj e vrskata
        Dim Sifra_Nal As Integer
        Dim Broj_Nal As Integer
        Dim Datum_Nal As Date
        'Podatoci za soodvetniot Arh_Dokumenti
        Dim Delov_God As Integer
        Dim Arh_Broj As Integer
        Dim PodBroevi As Integer
        Dim Datum_Arh As Date
        Dim Predmet As String
    End Structure
#End Region

    '---------------- Osnovni Podatoci za Dokumentot -------------------------
    Dim daliFtp As String = TekParam.DaliFtp

    ''' <summary>
    ''' Base folder for downloaded attachments; downloadFTP appends ArhTempDoc\ directly, so the
    ''' value needs a trailing backslash for the files to land inside that subfolder.
    ''' </summary>
    Private bPatekaExe As String
    ''' <summary>
    ''' Key parts are kept as strings, and an empty string means not entered; KompletenKluc, VoRed,
    ''' SledenBroj and SledenBrojPodBroevi all test for that.
    ''' </summary>
    Private bDelov_god, bArh_Broj, bPodBroevi, bPredmet As String
    Private bDatum_Dok As Date
    Private bDatum_Arh As Date
    Private bSifra_Kup, bIme_Lice As String
    Private bBrojDok As String
    Private bSifra_Oe As String
    Private bSif_ArhPodVidDok As String
    Private bSif_SostDok As String
    Private bTraenDok As String
    Private bPatekaDok As String
    Private bBr_Lista_Dok As Integer
    Private bIznos_Dok As Decimal
    Private bVaznost_Dok As Date
    Private pDelov_god, pArh_Broj, pPodBroevi As String

    '---------------- Slika od dokumentot -------------------------------
    Private bDaliPodigniSlika As Boolean
    ''' <summary>
    ''' True only after PodigniEdnaSlika found an image row; BrisiDocSlika skips its delete while
    ''' this is False.
    ''' </summary>
    Private bImaseSlika As Boolean
    Private bSlika As Byte()

    '------------- Drugi (*.doc, *.xls) Dokumenti od Arhiva ------------
    Private bImaseDrDok As Boolean
    ''' <summary>
    ''' Attachment list. After DrugoReset or a load it is an empty array, and after BrisiFajl
    ''' removes the last entry it is Nothing; the save and add methods accept both.
    ''' </summary>
    Private bDokumenti() As ArhDokument
    Private bDaliPodigniBrowser As Boolean

    'Dokументи врзани со овој документ
    Private bImaseArhDokrVrski As Boolean
    ''' <summary>
    ''' Switches for the side parts; they are read when a load, save or delete runs, not when they
    ''' are set.
    ''' </summary>
    Private bDaliPodigniDokrVrska As Boolean
    Private bArhDokrVrska() As ArhDokr_Vrska

    ''' <summary>
    ''' FTP credentials handed to every wFtpClient created for an upload, download or delete.
    ''' </summary>
    Private bUsername As String
    Private bPassword As String

    '----------------------- SO EVENTI JAVUVA NA SE IZMENI STAVKI Vo OBJEKTOT ---------------------
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        Return "ArhDokumenti"
    End Function

    '-------------------------------- RESETIRANJE NA PROMENLIVITE ------------------
    Protected Overrides Sub KlucReset()
        ' Clears only the archive number and sub-number; bDelov_god is left as it is, so the year
        ' carries over to the next record.
        bArh_Broj = ""
        bPodBroevi = ""
    End Sub
    ''' <summary>
    ''' Brings everything outside the key to the state of a new record: dates become today, the
    ''' validity date gets the 1/1/2000 marker that ParamOpst turns into NULL, and the side arrays
    ''' become empty rather than Nothing, so loops over them run zero times.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bPredmet = ""
        bSifra_Kup = ""
        bIme_Lice = ""
        bBrojDok = ""
        bSifra_Oe = ""
        bDatum_Dok = Date.Today
        bDatum_Arh = Date.Today
        ' The sub-type is kept from one record to the next unless the ResetirajPodvid parameter is
        ' D.
        If TekParam.ResetirajPodvid = "D" Then bSif_ArhPodVidDok = ""
        bBr_Lista_Dok = 0
        bIznos_Dok = 0
        bSif_SostDok = ""
        bTraenDok = ""
        bPatekaDok = ""
        bImaseSlika = False
        bSlika = Nothing
        bImaseDrDok = False
        bImaseArhDokrVrski = False
        bVaznost_Dok = TxtVoDate("1/1/2000")
        bDokumenti = New ArhDokument() {}
        bArhDokrVrska = New ArhDokr_Vrska() {}
        ' Lets listeners redisplay the fields that were just cleared.
        RaiseEvent DodeliOdObj()
    End Sub
    '-------------------------------- SPECIFICNI PARAM ------------------------------
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        ' With SebePodigni True the key comes from the current b fields through ParamKluc;
        ' otherwise ParamKluc_OdParam supplies it. Both clear the parameter list before adding the
        ' key.
        With MojCmd
            .CommandText = "arh_PodigniArhDokumenti"
            .Parameters.Clear()
            If SebePodigni = True Then
                Call ParamKluc(MojCmd)
            Else
                Call ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Raises DodeliOdObj whenever the base class calls this hook.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_ZacuvajArhDokumenti"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniArhDokumenti"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Deleting the main row needs only the three key parts.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiArhDokumenti"
            Call ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call that the Slika, DrugiDokumenti and ArhDokrVrski
    ''' setters make, for callers that change the object some other way.
    ''' </summary>
    Public Sub ForsCepnat()
        Call ObrabCepnat(True)
    End Sub

    '------------------ Koi se parametri zaednicki za azuriranja -----------
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        ' Builds the full parameter set for insert and update. Sifra_Kup, Sifra_Oe, Sif_PodVid,
        ' Sif_SostDok and PatekaDok are sent as NULL when empty, so bSifra_Kup "" sends NULL and
        ' "15" sends "15". Predmet, Ime_Lice, BrojDok and Traen_Dok are sent as they are, empty
        ' strings included.
        With MojCmd
            .Parameters.Clear()
            ' ParamKluc clears the list again, so every other parameter has to be added after this
            ' call.
            Call ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Predmet", bPredmet))
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlParameter("@Ime_Lice", bIme_Lice))
            .Parameters.Add(New SqlParameter("@BrojDok", bBrojDok))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", DBNull.Value, bSifra_Oe)))
            .Parameters.Add(New SqlParameter("@Datum_Arh", bDatum_Arh))
            .Parameters.Add(New SqlParameter("@Sif_PodVid", IIf(bSif_ArhPodVidDok = "", DBNull.Value, bSif_ArhPodVidDok)))
            .Parameters.Add(New SqlParameter("@Br_Lista_Dok", bBr_Lista_Dok))
            .Parameters.Add(New SqlParameter("@Iznos_Dok", bIznos_Dok))
            .Parameters.Add(New SqlParameter("@Sif_SostDok", IIf(bSif_SostDok = "", DBNull.Value, bSif_SostDok)))
            .Parameters.Add(New SqlParameter("@Traen_Dok", bTraenDok))
            .Parameters.Add(New SqlParameter("@PatekaDok", IIf(bPatekaDok = "", DBNull.Value, bPatekaDok)))
            ' The 1/1/2000 marker stands for no validity date: a date equal to it is sent as NULL,
            ' and any other date is sent as itself.
            .Parameters.Add(New SqlParameter("@Vaznost_Dok", IIf(bVaznost_Dok = TxtVoDate("1/1/2000"), DBNull.Value, bVaznost_Dok)))

        End With
    End Sub
    '------------------ Dodatni brisenja vo Transakcija ------------------
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        ' Image and attachments exclude each other here: with DaliPodigniSlika on, attachments are
        ' left alone even when DaliPodigniBrowser is on. The links are handled on their own flag.
        ' The result is True whatever the helpers return.
        If DaliPodigniSlika Then
            Call BrisiDocSlika(MojCmd)
        ElseIf DaliPodigniBrowser Then
            Call BrisiDrugiDoc(MojCmd)
        End If

        If DaliPodigniDokrVrska Then
            Call BrisiArhDokrVrski(MojCmd)
        End If

        Return True
    End Function
    '------------------- Dodatno podigni vo NepostojatTransakcija ------------------
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        ' Runs after the main row has been read, so the b key fields already hold the loaded key;
        ' the side queries share cnTek with it.
        If DaliPodigniSlika Then
            Call PodigniEdnaSlika(bDelov_god, bArh_Broj, bPodBroevi, cnTek)
        Else
            If DaliPodigniBrowser Then
                Call PodigniDrugiDoc(bDelov_god, bArh_Broj, bPodBroevi, cnTek)
            End If
        End If

        'dodadeno podatoci od drugi dokumenti
        If DaliPodigniDokrVrska Then
            Call PodigniArhDokrVrska(bDelov_god, bArh_Broj, bPodBroevi, cnTek)
        End If
    End Sub
    '------------------- Dodatni Transakcija Novi (kako prv) Azuriranja -------
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        ' On save the image flag alone decides. When it is off, ZacuvajDrugiDok writes whatever
        ' bDokumenti holds, whether or not DaliPodigniBrowser is set.
        If DaliPodigniSlika Then
            Call ZacuvajSlika(MojCmd)
        Else
            Call ZacuvajDrugiDok(MojCmd)
        End If

        If DaliPodigniDokrVrska Then
            Call ZauvajArhDokrVrska(MojCmd)
        End If

        Return True
    End Function
    '------------------ Dodatni Transakcija Izmeni (kako vtor) Azuriranja ---------
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        'Iskreno, ne se zovrzuvame --- brisi ja slikata pa zapisho nova
        Call DodatnoBrisi(MojCmd)
        ' Delete has to come before insert. The side rows are replaced wholesale from the image
        ' and arrays in memory, and reversing the order would remove the rows just written.
        ' BrisiDocSlika and BrisiArhDokrVrski depend on what the last load found, so parts that
        ' were never loaded are inserted without removing any old rows.
        Call DodatnoNov(MojCmd)

        Return True
    End Function

    '----------------------- Zameni/Ubavi slika za dokumentot ----------------------
    Private Function ZacuvajSlika(ByVal MojCmd As SqlCommand) As Boolean
        ' With no image nothing is written, so an update with bSlika Nothing, following the delete
        ' in DodatnoIzm, leaves the record without an image.
        If bSlika Is Nothing Then Return True
        With MojCmd
            ' Command type, text and parameters are all reset because the same command object
            ' carries the main save and each side command in turn.
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_ZacuvajDocSlika"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
            ' Declared with SqlDbType.Image so the byte array is sent as binary data; the value is
            ' set on the next line because this constructor takes a type, not a value.
            .Parameters.Add(New SqlParameter("@SlikaDoc", SqlDbType.Image))
            .Parameters("@SlikaDoc").Value = bSlika
            .ExecuteNonQuery()
        End With

        Return True
    End Function
    '------------------- Brisi slika od Dokument -----------------------------
    Private Function BrisiDocSlika(ByVal MojCmd As SqlCommand) As Boolean
        ' Skipped unless the last load found an image, so a record loaded with DaliPodigniSlika
        ' off keeps its stored image when it is deleted.
        If bImaseSlika = False Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_BrisiDocSlika"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))

            .ExecuteNonQuery()
        End With

        Return True
    End Function
    'brise FTP file
    Private Function BrisiFTP() As Boolean
        ' Removes the server copies of attachments before their rows are deleted. Entries whose
        ' PatekaFTP does not start with lowercase ftp, such as files kept in the database, are
        ' passed over. An error is shown in a message box and ends the loop, so later files stay
        ' on the server, and the method still returns True.
        If bImaseDrDok = False Then Return True

        Dim Faltovi() As String
        Dim brDokumenti As Integer = bDokumenti.Length()
        Dim Patekapom As String = ""
        Dim RacunarFTP As String = ""
        Dim Folder As String = ""
        Dim ImeFajl As String = ""
        Dim indeks As Integer = 0

        Try
            For indeks = 0 To brDokumenti - 1

                Patekapom = (bDokumenti(indeks).PatekaFTP)
                If Not Patekapom.StartsWith("ftp") Then Continue For
                Faltovi = Patekapom.Split("/")
                RacunarFTP = Faltovi(2)
                Folder = Faltovi(3)
                ImeFajl = Faltovi(4)

                ' A new client is created for each file.
                Dim ftpBrisi As New wFtpClient(RacunarFTP, bUsername, bPassword)
                ftpBrisi.FtpDelete(Folder & "/" & ImeFajl)

            Next

        Catch eError As Exception
            MsgBox(eError.Message)
        End Try

        Return True
    End Function
    '------------------- Brisi drugi dokumenti od Dokumentot ---------------
    Private Function BrisiDrugiDoc(ByVal MojCmd As SqlCommand) As Boolean
        ' Both branches run the same procedure. In FTP mode the server files are removed first,
        ' and the rows are deleted when BrisiFTP returns True, which it does whenever it finishes
        ' without throwing. daliFtp was read from TekParam when the object was created, so
        ' changing the parameter later does not affect an existing object.
        Dim vnes As Boolean
        If daliFtp = "D" Then
            If BrisiFTP() = True Then
                With MojCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "arh_BrisiDrugiDoc"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
                    .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
                    .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
                    .ExecuteNonQuery()
                End With
                vnes = True
            End If
        Else
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_BrisiDrugiDoc"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
                .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
                .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
                .ExecuteNonQuery()
            End With

            vnes = True
        End If
        Return vnes
    End Function
    '------------------- Brisi Arh_DokrVrski --------------------------------
    Private Function BrisiArhDokrVrski(ByVal MojCmd As SqlCommand) As Boolean
        ' Runs only when the last load found links, so the links of a record loaded with
        ' DaliPodigniDokrVrska off are not deleted.
        If bImaseArhDokrVrski = False Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_BrisiArhDokrVrska"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))

            .ExecuteNonQuery()
        End With

        Return True
    End Function
    '---------------------- Zacuvaj drugo dokumenti -----------------------
    Private Function ZacuvajDrugiDok(ByVal MojCmd As SqlCommand) As Boolean
        Dim indeks As Integer

        If bDokumenti Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_ZacuvajDrugiDoc"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
            ' @SlikaDoc and @PatekaDoc are declared once with their types and filled again for
            ' each entry, so each execution writes one row per attachment.
            .Parameters.Add(New SqlParameter("@SlikaDoc", SqlDbType.Image))
            .Parameters.Add(New SqlParameter("@PatekaDoc", SqlDbType.NVarChar))

            ' After DrugoReset bDokumenti is an empty array, UBound is -1 and no row is written.
            ' In FTP mode only the FTP path is stored, and a file whose upload throws fails the save;
            ' a file kept in the database before FTP was switched on is stored there again.
            For indeks = 0 To UBound(bDokumenti)

                If daliFtp = "D" AndAlso ObjVoStr(bDokumenti(indeks).PatekaFTP).StartsWith("ftp") Then
                    If ZacuvajFTP(bDokumenti(indeks).PatekaDokLocal, bDokumenti(indeks).PatekaFTP) = True Then
                        .Parameters("@SlikaDoc").Value = DBNull.Value
                        .Parameters("@PatekaDoc").Value = bDokumenti(indeks).PatekaFTP
                        .ExecuteNonQuery()
                    End If
                Else
                    ' Outside FTP mode, or for an entry without an FTP address, the bytes go into
                    ' the row (NULL when the entry has none), together with PatekaDokLocal as the
                    ' stored path.
                    .Parameters("@SlikaDoc").Value = IIf(bDokumenti(indeks).PodatokDok Is Nothing, DBNull.Value, bDokumenti(indeks).PodatokDok)
                    .Parameters("@PatekaDoc").Value = bDokumenti(indeks).PatekaDokLocal
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    'upload FTP file
    Private Function ZacuvajFTP(ByVal patekaLocal As String, ByVal patekaFTP As String) As Boolean
        Dim result As Boolean
        Dim Faltovi() As String
        Dim Temppateka As String
        Dim RacunarFTP As String
        Dim Folder As String
        Dim ImeFajl As String
        Try
            Temppateka = patekaFTP.Substring(6, patekaFTP.Length - 6)
            Faltovi = Temppateka.Split("/")
            RacunarFTP = Faltovi(0)
            Folder = Faltovi(1)
            ImeFajl = Faltovi(2)

            ' The file is read from patekaLocal on this machine. For an entry that came from
            ' downloadFTP this is the copy under ArhTempDoc, so that copy has to exist when the
            ' record is saved again.
            Dim ftpStartuvaj As New wFtpClient(RacunarFTP, bUsername, bPassword)
            result = ftpStartuvaj.Upload(patekaLocal, Folder & "/" & ImeFajl)
            ' result becomes True whenever Upload returns without an exception. An upload that
            ' throws fails the save, so its transaction is rolled back.
            result = True
        Catch eError As Exception
            Throw
        End Try
        Return result
    End Function

    'download FTP file
    Private Function downloadFTP(ByVal patekaLocal As String, ByVal patekaFTP As String, ByVal i As Integer) As Boolean
        ' Fetches attachment i from the server into bPatekaExe ArhTempDoc under its server file
        ' name. It then reads the file back to fill the entry's bytes and points the entry's local
        ' and temp paths at that copy. The address is split as in ZacuvajFTP.
        Dim result As Boolean
        Dim Faltovi() As String
        Dim Temppateka As String
        Dim RacunarFTP As String
        Dim Folder As String
        Dim ImeFajl As String
        Try
            Temppateka = patekaFTP.Substring(6, patekaFTP.Length - 6)
            Faltovi = Temppateka.Split("/")
            RacunarFTP = Faltovi(0)
            Folder = Faltovi(1)
            ImeFajl = Faltovi(2)

            Dim ftpStartuvaj As New wFtpClient(RacunarFTP, bUsername, bPassword)
            result = ftpStartuvaj.Download(Folder & "/" & ImeFajl, bPatekaExe & "ArhTempDoc\" & ImeFajl, True)
            bDokumenti(i).PodatokDok = IO.File.ReadAllBytes(bPatekaExe & "ArhTempDoc\" & ImeFajl)
            bDokumenti(i).PatekaDokLocal = patekaLocal & ImeFajl
            bDokumenti(i).PatekaDokTemp = patekaLocal & ImeFajl
        Catch eError As Exception
            ' A failure is shown in a message box, and the entry keeps only its FTP address, with
            ' no bytes. The result stays False when Download throws; PodigniDrugiDoc does not look
            ' at it.
            MsgBox(eError.Message)
        End Try

        Return result
    End Function
    '------------------- Zacuvaj vo Arh_DokrVrska -------------------------
    Private Function ZauvajArhDokrVrska(ByVal MojCmd As SqlCommand) As Boolean
        Dim indeks As Integer

        If bArhDokrVrska Is Nothing Then Return True
        ' Only the three codes of each link are written, next to the key; the other fields of
        ' ArhDokr_Vrska are not sent. An empty array writes nothing.
        If Not bArhDokrVrska Is Nothing AndAlso UBound(bArhDokrVrska) >= 0 Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_ZacuvajDokrVrska"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
                .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
                .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", SqlDbType.Int))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SqlDbType.Int))
                .Parameters.Add(New SqlParameter("@Broj_Dok", SqlDbType.Int))

                For indeks = 0 To UBound(bArhDokrVrska)
                    .Parameters("@Sifra_Oe").Value = bArhDokrVrska(indeks).Sifra_Oe
                    .Parameters("@Sifra_Dok").Value = bArhDokrVrska(indeks).Sifra_Dok
                    .Parameters("@Broj_Dok").Value = bArhDokrVrska(indeks).Broj_Dok
                    .ExecuteNonQuery()
                Next
            End With
        End If

        Return True
    End Function

    '------------------- Podigni edna Slika za dokumentot -----------------------
    Private Function PodigniEdnaSlika(ByVal pDelov_god As String, _
                                      ByVal pArh_Broj As String, _
                                      ByVal pPodBroevi As String, _
                                      ByVal cnTek As SqlConnection) As Boolean
        Dim cmdPodSlika As New SqlCommand
        Dim WrRead As sqlDataReader
        ' Cleared before the flag check so a True left over from the previous record never
        ' survives a load.
        bImaseSlika = False 'za da podigneme odnovo

        If Not bDaliPodigniSlika Then Return True

        With cmdPodSlika
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniDocSlika"
            .Parameters.Clear()
            .Parameters.Add(New sqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New sqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New sqlParameter("@PodBroevi", pPodBroevi))
        End With

        Try
            ' A NULL SlikaDoc cannot be converted to a byte array, so it ends in the Catch and the
            ' record counts as having no image.
            WrRead = cmdPodSlika.ExecuteReader()
            If WrRead.Read Then
                bSlika = WrRead("SlikaDoc")
                bImaseSlika = True
            Else
                bSlika = Nothing
            End If
            WrRead.Close()
        Catch ex As Exception
            Try
                WrRead.Close()
            Catch ex2 As Exception
            End Try
        End Try

        Return True
    End Function
    '------------------- Podigni drugu dokumenti --------------------------------
    Private Function PodigniDrugiDoc(ByVal pDelov_god As String, _
                                     ByVal pArh_Broj As String, _
                                     ByVal pPodBroevi As String, _
                                     ByVal cnTek As SqlConnection) As Boolean
        Dim cmdPodDr As New SqlCommand
        Dim DsPom As New DataSet
        Dim DaPom As SqlDataAdapter
        Dim rind As Integer

        ' bImaseDrDok stays False when no rows come back or the fill fails. In that case BrisiFTP
        ' removes nothing from the FTP server, and no file of the previously loaded record stays.
        bImaseDrDok = False 'za da go podignime odnovo
        bDokumenti = New ArhDokument() {}

        If Not bDaliPodigniBrowser Then Return True 'ako ne e potrebno da se napravit browser ekransko

        With cmdPodDr
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniDrugiDoc"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", pPodBroevi))
        End With
        Try
            DaPom = New SqlDataAdapter(cmdPodDr)
            DaPom.Fill(DsPom)
            If DsPom.Tables.Count > 0 Then
                If DsPom.Tables(0).Rows.Count > 0 Then
                    bImaseDrDok = True
                    ' ReDim replaces the array, so files added with DodadiFajl before the load are
                    ' dropped.
                    ReDim bDokumenti(DsPom.Tables(0).Rows.Count - 1)
                    With DsPom.Tables(0)
                        For rind = 0 To .Rows.Count() - 1
                            ' Datoteka zacuvana vo bazata pred da se vkluci FTP se podiga od bazata.
                            If daliFtp = "D" AndAlso ObjVoStr(.Rows(rind)("PatekaDoc")).StartsWith("ftp") Then
                                bDokumenti(rind).PatekaFTP = ObjVoStr(.Rows(rind)("PatekaDoc"))
                                ' Each FTP attachment is downloaded during the load itself, one
                                ' server connection per file, before the load returns.
                                downloadFTP(bPatekaExe & "ArhTempDoc\", bDokumenti(rind).PatekaFTP, rind)

                            Else
                                bDokumenti(rind).PatekaDokLocal = ObjVoStr(.Rows(rind)("PatekaDoc"))
                                ' Copying the database path into PatekaFTP keeps these entries out
                                ' of the ftp branches of BrisiFTP and ZacuvajDrugiDok, as long as
                                ' that path does not itself start with ftp.
                                bDokumenti(rind).PatekaFTP = bDokumenti(rind).PatekaDokLocal
                                bDokumenti(rind).PodatokDok = .Rows(rind)("SlikaDoc")

                            End If

                        Next
                    End With
                End If
            Else
                bImaseDrDok = False
            End If

        Catch ex As Exception
            ' A failed fill or row read is reported in a message box and clears bImaseDrDok;
            ' entries placed in bDokumenti before the failure stay in the array.
            Try
                bImaseDrDok = False
                MsgBox(ex.Message)
            Catch ex2 As Exception
            End Try
        End Try

        Return True
    End Function
    '------------------- Podigni ArhDokrVrska --------------------------------
    Private Function PodigniArhDokrVrska(ByVal pDelov_god As String, _
                                     ByVal pArh_Broj As String, _
                                     ByVal pPodBroevi As String, _
                                     ByVal cnTek As SqlConnection) As Boolean
        Dim cmdPodArhDokr As New SqlCommand
        Dim DsPom As New DataSet
        Dim DaPom As SqlDataAdapter
        Dim rind As Integer

        ' Reset before reading so the links of the previous record never carry over.
        bImaseArhDokrVrski = False
        bArhDokrVrska = New ArhDokr_Vrska() {}

        If Not bDaliPodigniDokrVrska Then Return True 'ako ne e potrebno da se napravit browser ekransko

        With cmdPodArhDokr
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniArhDokrVrska"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", pPodBroevi))
        End With
        Try
            DaPom = New SqlDataAdapter(cmdPodArhDokr)
            DaPom.Fill(DsPom)
            If DsPom.Tables.Count > 0 Then
                If DsPom.Tables(0).Rows.Count > 0 Then
                    bImaseArhDokrVrski = True
                    ReDim bArhDokrVrska(DsPom.Tables(0).Rows.Count - 1)
                    With DsPom.Tables(0)
                        For rind = 0 To .Rows.Count() - 1
                            ' The key parts go through Convert.ToInt32, so a non-numeric key
                            ' throws here and, through the silent Catch, leaves bImaseArhDokrVrski
                            ' False.
                            bArhDokrVrska(rind).Delov_God = Convert.ToInt32(pDelov_god)
                            bArhDokrVrska(rind).Arh_Broj = Convert.ToInt32(pArh_Broj)
                            bArhDokrVrska(rind).PodBroevi = Convert.ToInt32(pPodBroevi)
                            bArhDokrVrska(rind).Sifra_Oe = ObjVoInt(.Rows(rind)("Sifra_Oe"))
                            bArhDokrVrska(rind).Sifra_Dok = ObjVoInt(.Rows(rind)("Sifra_Dok"))
                            bArhDokrVrska(rind).Broj_Dok = ObjVoInt(.Rows(rind)("Broj_Dok"))
                            bArhDokrVrska(rind).Datum_Dok = ObjVoDate(.Rows(rind)("Datum_Dok"))
                            bArhDokrVrska(rind).Sifra_Kup = ObjVoInt(.Rows(rind)("Sifra_Kup"))
                            bArhDokrVrska(rind).ImeKup = ObjVoStr(.Rows(rind)("ImeKup"))
                            bArhDokrVrska(rind).Sifra_Nal = ObjVoInt(.Rows(rind)("Sifra_Nal"))
                            bArhDokrVrska(rind).Broj_Nal = ObjVoInt(.Rows(rind)("Broj_Nal"))
                            bArhDokrVrska(rind).Datum_Nal = ObjVoDate(.Rows(rind)("Datum_Nal"))
                            bArhDokrVrska(rind).Iznos = ObjVoDec(.Rows(rind)("Iznos"))
                        Next
                    End With
                End If
            Else
                bImaseArhDokrVrski = False
            End If

        Catch ex As Exception
            ' Errors are swallowed without a message; rows filled before the failure stay in
            ' bArhDokrVrska.
            Try
                bImaseArhDokrVrski = False
            Catch ex2 As Exception
            End Try
        End Try

        Return True
    End Function

    '------------ Proverka dali vneseni dovolno podatoci --------------------
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' Checks the object's state first, then the key parts in the order year, number,
        ' sub-number, and reports only the first part that is missing. Example: with the year set
        ' and bArh_Broj empty, the message is the nevneseno and pole resource texts followed by
        ' m-arhbroj. No other field is checked.
        Dim GreskaPoRed, Neposto, Polinja As String

        Neposto = resTek.GetString("nevneseno")
        Polinja = resTek.GetString("pole")
        GreskaPoRed = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bDelov_god = "" Then
            GreskaPoRed = resTek.GetString("m-delovgod")
        ElseIf bArh_Broj = "" Then
            GreskaPoRed = resTek.GetString("m-arhbroj")
        ElseIf bPodBroevi = "" Then
            GreskaPoRed = resTek.GetString("m-podbroevi")
        End If


        If GreskaPoRed <> "" Then
            NasaGreska.Poraka = Neposto & Polinja & GreskaPoRed
            Return False
        End If

        Return True
    End Function

    '----------------------- Od reader --> vo parametri --------------------
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        ' With DaliSifra False only the non-key columns are copied, and the key stays as the
        ' caller set it. A missing column or failed conversion is shown in a message box; fields
        ' read before it keep their new values and the rest keep their old ones.
        Try
            If DaliSifra Then
                bDelov_god = ObjVoStr(sqlRead("Delov_God"))
                bArh_Broj = ObjVoStr(sqlRead("Arh_Broj"))
                bPodBroevi = ObjVoStr(sqlRead("PodBroevi"))
            End If
            bPredmet = ObjVoStr(sqlRead("Predmet"))
            bDatum_Dok = ObjVoDate(sqlRead("Datum_Dok"))
            bSifra_Kup = ObjVoStr(sqlRead("Sifra_Kup"))
            bIme_Lice = ObjVoStr(sqlRead("Ime_Lice"))
            bBrojDok = ObjVoStr(sqlRead("BrojDok"))
            bSifra_Oe = ObjVoStr(sqlRead("Sifra_Oe"))
            bDatum_Arh = ObjVoDate(sqlRead("Datum_Arh"))
            bSif_ArhPodVidDok = ObjVoStr(sqlRead("Sif_PodVid"))
            bBr_Lista_Dok = ObjVoInt(sqlRead("Br_Lista_Dok"))
            bIznos_Dok = ObjVoDec(sqlRead("Iznos_Dok"))
            bSif_SostDok = ObjVoStr(sqlRead("Sif_SostDok"))
            bTraenDok = ObjVoStr(sqlRead("Traen_Dok"))
            bPatekaDok = ObjVoStr(sqlRead("PatekaDok"))
            bVaznost_Dok = ObjVoDate(sqlRead("Vaznost_Dok"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub
    '------------------ Koi parametri vo Cmd se prakjaat na klucot ----------
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        ' Clears the list before adding the key, so it can only be the first step of any parameter
        ' setup.
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", bPodBroevi))
        End With
    End Sub
    '----------------- Klucni para. Kogo imame par. od param. ---------------
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", pPodBroevi))
        End With
    End Sub
    '--------------- Proverka dali e kompletiran kluc -----------------------
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        'Proveruvame sega - dali SVITE delovi od klucot se popolneti
        If bDelov_god = "" OrElse bArh_Broj = "" OrElse bPodBroevi = "" Then
            ' The property setters trim every key part, so a value made only of spaces counts as
            ' missing here.
            Return False
        End If

        Return True
    End Function
    '------------- Podigni (preku objektot) -----------------------------
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Public entry for loading. It passes False where SebePodigni passes True, and it raises
        ' DodeliOdObj after the base load whether or not the load succeeded.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    'Ova se povikuva samo interno od ovoj objekt
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski

        ' Loads by the current b key fields with PostoiNepostoi; the error details in NasaGreska
        ' are dropped and only the Boolean result is returned.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
    End Function

    '------------------- Najdi Sleden Arh Broj vo godinava (a inc za 1) -----------
    Public Function SledenBroj() As String
        ' Proposes the next archive number for the current year. The procedure returns the current
        ' value through @Arh_Broj and this adds 1, so 41 gives 42. A nonzero return code or any
        ' exception gives 1, and an empty year gives an empty string.
        Dim ErrorNum As Integer
        Dim MojCmd As New SqlCommand
        Dim gPoraka As String

        If bDelov_god = "" Then Return ""

        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_NajdiSleden_ArhBroj"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
                .Parameters.Add(New SqlParameter("@Arh_Broj", SqlDbType.Int))
                .Parameters("@Arh_Broj").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ErrorNum = Convert.ToInt32(.Parameters("@Greska").Value)

                If ErrorNum = 0 Then
                    gPoraka = ObjVoStr(ObjVoInt(.Parameters("@Arh_broj").Value) + 1)
                Else
                    gPoraka = "1"
                End If
            End With

        Catch ex As Exception
            gPoraka = "1"
        End Try

        Return gPoraka
    End Function
    '------------------- Najdi Sleden Arh Podbroevi vo arhivata (a inc za 1) -----------
    Public Function SledenBrojPodBroevi() As String
        ' Same scheme for the sub-number within one year and archive number: an output of 3 gives
        ' 4, a nonzero return code or an exception gives 1, and a missing year or number gives an
        ' empty string.
        Dim ErrorNum As Integer
        Dim MojCmd As New SqlCommand
        Dim gPoraka As String

        If Not (bDelov_god <> "" AndAlso bArh_Broj <> "") Then Return ""

        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_NajdiSleden_PodBroj"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Delov_God", bDelov_god))
                .Parameters.Add(New SqlParameter("@Arh_Broj", bArh_Broj))
                .Parameters.Add(New SqlParameter("@PodBroevi", SqlDbType.Int))
                .Parameters("@PodBroevi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ErrorNum = Convert.ToInt32(.Parameters("@Greska").Value)
                If ErrorNum = 0 Then
                    gPoraka = ObjVoStr(ObjVoInt(.Parameters("@PodBroevi").Value) + 1)
                Else
                    gPoraka = "1"
                End If
            End With

        Catch ex As Exception
            gPoraka = "1"
        End Try

        Return gPoraka
    End Function
    '------------------ Dodadi fajl od user selekt. vo aray bDokumenti ------
    Public Sub DodadiFajl(ByVal file() As Byte, ByVal PatekaDocLocal As String)
        ' Appends one file. With bDokumenti Nothing or empty the entry goes to index 0, and with n
        ' entries it goes to index n. No FTP address is set, so ZacuvajDrugiDok stores the bytes
        ' in the database; DodadiFajlPateka is the variant for a file going to the server.
        Dim indeks As Integer = 0
        If Not bDokumenti Is Nothing Then
            indeks = UBound(bDokumenti)
            indeks = indeks + 1
        End If

        ReDim Preserve bDokumenti(indeks)
        bDokumenti(indeks).PodatokDok = file
        bDokumenti(indeks).PatekaDokLocal = PatekaDocLocal
        bDokumenti(indeks).PatekaDokTemp = PatekaDocLocal
        bImaseDrDok = True

    End Sub

    '------------------ Dodadi fajl od user selekt. vo aray bDokumenti ------
    Public Sub DodadiFajlPateka(ByVal PatekaDocLocal As String, ByVal PatekaFTP As String, ByVal file() As Byte)
        ' Starting at -1 gives index 0 for Nothing, and UBound gives -1 for an empty array, so
        ' that case also lands at 0.
        Dim indeks As Integer = -1
        If Not bDokumenti Is Nothing Then
            indeks = UBound(bDokumenti)
        End If
        indeks = indeks + 1
        ReDim Preserve bDokumenti(indeks)
        bDokumenti(indeks).PodatokDok = file
        bDokumenti(indeks).PatekaDokLocal = PatekaDocLocal
        bDokumenti(indeks).PatekaDokTemp = PatekaDocLocal
        ' The FTP address chooses the branch in ZacuvajDrugiDok: in FTP mode, an address starting
        ' with ftp makes the save upload PatekaDocLocal and store only the address.
        bDokumenti(indeks).PatekaFTP = PatekaFTP
        bImaseDrDok = True

    End Sub
    '-------------------- Brisi fajl od arh_DrugiDoc (od aray bDokumenti) --------
    Public Sub BrisiFajl(ByVal kojDokument As Integer)
        Dim noviDokumenti() As ArhDokument
        Dim indeks As Integer = 0
        Dim indeksBr As Integer = 0

        ' This works only when DaliPodigniBrowser is on. It removes the zero-based entry
        ' kojDokument by copying the others in order, and an index outside the array removes
        ' nothing. Removing the only entry leaves bDokumenti as Nothing and the record without
        ' attachments. Stored files change only
        ' on the next save, when an update rewrites all of them from this array.
        If DaliPodigniBrowser Then
            If UBound(bDokumenti) >= 0 Then
                For indeks = 0 To UBound(bDokumenti)
                    If indeks <> kojDokument Then
                        ReDim Preserve noviDokumenti(indeksBr)
                        noviDokumenti(indeksBr).PatekaDokLocal = bDokumenti(indeks).PatekaDokLocal
                        noviDokumenti(indeksBr).PatekaDokTemp = bDokumenti(indeks).PatekaDokTemp
                        noviDokumenti(indeksBr).PatekaDokWeb = bDokumenti(indeks).PatekaDokWeb
                        noviDokumenti(indeksBr).PodatokDok = bDokumenti(indeks).PodatokDok
                        noviDokumenti(indeksBr).PatekaFTP = bDokumenti(indeks).PatekaFTP
                        indeksBr = indeksBr + 1
                    End If
                Next
                bDokumenti = noviDokumenti
                ' ImaDrugiDokumenti follows the result, so it turns False once nothing is left.
                bImaseDrDok = noviDokumenti IsNot Nothing
            End If
        End If
    End Sub
    '---------------- Properties on Properties on ... ---------------------------
    Public Property Delov_God() As String
        Get
            Return bDelov_god
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing, since it is trimmed. Once all three parts are filled,
            ' each assignment loads the record. Setting year, number and sub-number in turn loads
            ' once, at the last one, and changing PodBroevi from 1 to 2 on a full key loads the
            ' new record at once.
            bDelov_god = (Value.Trim)
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property Arh_Broj() As String
        Get
            Return bArh_Broj
        End Get
        Set(ByVal Value As String)
            ' Same trim and automatic load as Delov_God.
            bArh_Broj = (Value.Trim)
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property PodBroevi() As String
        Get
            Return bPodBroevi
        End Get
        Set(ByVal Value As String)
            ' Same trim and automatic load as Delov_God.
            bPodBroevi = (Value.Trim)
            If KompletenKluc(True) Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property Predmet() As String
        Get
            Return bPredmet
        End Get
        Set(ByVal Value As String)
            ' Only Predmet and the key parts are trimmed; the other text properties are stored as
            ' given, so a code made of one space is sent as that text rather than NULL.
            bPredmet = (Value.Trim)
        End Set
    End Property
    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            bDatum_Dok = Value
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Value
        End Set
    End Property
    Public Property Ime_Lice() As String
        Get
            Return bIme_Lice
        End Get
        Set(ByVal Value As String)
            bIme_Lice = Value
        End Set
    End Property
    Public Property BrojDok() As String
        Get
            Return bBrojDok
        End Get
        Set(ByVal Value As String)
            bBrojDok = Value
        End Set
    End Property

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value
        End Set
    End Property

    Public Property Datum_Arh() As Date
        Get
            Return bDatum_Arh
        End Get
        Set(ByVal Value As Date)
            bDatum_Arh = Value
        End Set
    End Property
    Public Property Sif_ArhPodVidDok() As String
        Get
            Return bSif_ArhPodVidDok
        End Get
        Set(ByVal Value As String)
            bSif_ArhPodVidDok = Value
        End Set
    End Property
    Public Property Br_Lista_Dok() As Integer
        Get
            Return bBr_Lista_Dok
        End Get
        Set(ByVal Value As Integer)
            bBr_Lista_Dok = Value
        End Set
    End Property
    Public Property Iznos_Dok() As Decimal
        Get
            Return bIznos_Dok
        End Get
        Set(ByVal Value As Decimal)
            bIznos_Dok = Value
        End Set
    End Property
    Public Property Sif_SostDok() As String
        Get
            Return bSif_SostDok
        End Get
        Set(ByVal Value As String)
            bSif_SostDok = Value
        End Set
    End Property

    Public Property TraenDok() As String
        Get
            Return bTraenDok
        End Get
        Set(ByVal Value As String)
            bTraenDok = Value
        End Set
    End Property


    Public Property PatekaDok() As String
        Get
            Return bPatekaDok
        End Get
        Set(ByVal Value As String)
            bPatekaDok = Value
        End Set
    End Property

    ''' <summary>
    ''' Decides whether the image, rather than the attachments, is loaded, deleted and written, so
    ''' set it before the key and before saving.
    ''' </summary>
    Public Property DaliPodigniSlika() As Boolean
        Get
            Return bDaliPodigniSlika
        End Get
        Set(ByVal Value As Boolean)
            bDaliPodigniSlika = Value
        End Set
    End Property

    ''' <summary>
    ''' Decides whether attachments are loaded and deleted; writing them depends only on
    ''' DaliPodigniSlika being off.
    ''' </summary>
    Public Property DaliPodigniBrowser() As Boolean
        Get
            Return bDaliPodigniBrowser
        End Get
        Set(ByVal Value As Boolean)
            bDaliPodigniBrowser = Value
        End Set
    End Property
    ''' <summary>
    ''' Decides whether links are loaded and written; deleting them also needs the last load to have
    ''' found links.
    ''' </summary>
    Public Property DaliPodigniDokrVrska() As Boolean
        Get
            Return bDaliPodigniDokrVrska
        End Get
        Set(ByVal Value As Boolean)
            bDaliPodigniDokrVrska = Value
        End Set
    End Property


    Public Property Slika() As Byte()
        Get
            Return bSlika
        End Get
        Set(ByVal Value As Byte())
            ' Assigning Nothing and then saving an update removes the stored image, provided the
            ' load found one.
            bSlika = Value
            Call ObrabCepnat(True)
        End Set
    End Property
    Public Property DrugiDokumenti() As ArhDokument()
        Get
            Return bDokumenti
        End Get
        Set(ByVal Value As ArhDokument())
            ' Leaves bImaseDrDok unchanged, and BrisiFTP reads that flag to decide whether any
            ' server file is removed, so set ImaDrugiDokumenti as well when replacing the array.
            bDokumenti = Value
            Call ObrabCepnat(True)
        End Set
    End Property
    Public Property ImaDrugiDokumenti() As Boolean
        Get
            Return bImaseDrDok
        End Get
        Set(ByVal Value As Boolean)
            bImaseDrDok = Value
        End Set
    End Property

    Public Property ImaArhDokrVrski() As Boolean
        Get
            Return bImaseArhDokrVrski
        End Get
        Set(ByVal Value As Boolean)
            ' This flag decides whether BrisiArhDokrVrski runs on delete and update.
            bImaseArhDokrVrski = Value
        End Set
    End Property

    Public Property ArhDokrVrski() As ArhDokr_Vrska()
        Get
            Return bArhDokrVrska
        End Get
        Set(ByVal Value As ArhDokr_Vrska())
            bArhDokrVrska = Value
            Call ObrabCepnat(True)
        End Set
    End Property

    Public Property Vaznost_Dok() As Date
        Get
            Return bVaznost_Dok
        End Get
        Set(ByVal Value As Date)
            ' Assign 1/1/2000 to store no validity date.
            bVaznost_Dok = Value
        End Set
    End Property

    Public Property PatekaExe() As String
        Get
            Return bPatekaExe
        End Get
        Set(ByVal Value As String)
            bPatekaExe = (Value)
        End Set
    End Property

    Public Property Username() As String
        Get
            Return bUsername
        End Get
        Set(ByVal Value As String)
            bUsername = (Value)
        End Set
    End Property
    Public Property Password() As String
        Get
            Return bPassword
        End Get
        Set(ByVal Value As String)
            bPassword = (Value)
        End Set
    End Property

End Class
