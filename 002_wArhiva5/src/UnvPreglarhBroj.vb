Option Strict Off
Option Explicit On 
''' <summary>
''' Lets the user pick an archived document and its sub-numbers from modal frmMatic lookup lists,
''' then loads that document's stored files and opens them with their associated programs.
''' PreglArhDok and PreglPodBroeviArhDokument each hand a stored-procedure command on the shared
''' connection cn to frmMatic and return the code the user chose. PodigniArhivskiDokument runs the
''' load chain. PodigniArhDokument reads rows into ArhDokument records, taking bytes from the row or
''' fetching them over FTP. ZacuvajLokalno writes those bytes under an ArhTempDoc folder, and each
''' written path is then started as a process.
''' </summary>
Public Class UnvPreglarhBroj

    ''' <summary>
    ''' One file row of an archived document; only PatekaDokLocal, PodatokDok and PatekaDokTemp are
    ''' filled by the code here, and PodatokDok stays Nothing for rows that have neither stored
    ''' bytes nor an ftp path.
    ''' </summary>
    Public Structure ArhDokument
        Public PatekaDokLocal As String
        Public PatekaDokWeb As String
        Public PodatokDok() As Byte
        Public PatekaDokTemp As String
    End Structure

    ''' <summary>
    ''' Returns the chosen archive number from frmMatic.Sifra and hands back the chosen row's Ime
    ''' through the ByRef PodBroevi, so callers get both values from one dialog.
    ''' </summary>
    Public Shared Function PreglArhDok(ByVal DelovGod As String, ByRef PodBroevi As String) As String

        Dim ArhBroj As String

        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PreglDok_ArhBroj"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", DelovGod))
        End With

        Dim TMat As New frmMatic("ARHDOKUMENTI", cmd)

        TMat.ShowDialog()

        ' If the dialog named a next control, focus moves to it on oForm after the dialog closes.
        If TMat.NarednaForma IsNot Nothing Then
            oForm.ActiveControl = TMat.NarednaForma
        End If

        ' Both values are read before Close, while the dialog object still holds the selection.
        ArhBroj = TMat.Sifra
        PodBroevi = TMat.Ime

        TMat.Close()

        Return ArhBroj
    End Function


    ''' <summary>
    ''' Same lookup pattern as PreglArhDok, but narrowed to one archive number and returning only
    ''' the chosen sub-number code.
    ''' </summary>
    Public Shared Function PreglPodBroeviArhDokument(ByVal DelovGod As String, ByVal Arh_Broj As String) As String

        Dim cmd As New SqlClient.SqlCommand
        Dim TMat As frmMatic

        ' Starts as an empty string, so the function still returns a string if nothing below
        ' assigns it.
        PreglPodBroeviArhDokument = ""

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PreglPodBroevi_ArhBroj"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", DelovGod))
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Arh_Broj))

        End With

        TMat = New frmMatic("ARHPODBROEVI", cmd)

        TMat.ShowDialog()

        If TMat.NarednaForma IsNot Nothing Then
            oForm.ActiveControl = TMat.NarednaForma
        End If

        PreglPodBroeviArhDokument = TMat.Sifra

        TMat.Close()

    End Function

    ''' <summary>
    ''' Returns True once the files were loaded and started. If anything throws, the message is
    ''' shown and the result stays at its default False because it is never assigned on that path.
    ''' </summary>
    Public Shared Function PodigniArhivskiDokument(ByVal Delov_God As String, ByVal Arh_Broj As String, ByVal PodBroevi As String, ByVal cnTek As SqlClient.SqlConnection, ByVal Naslov As String) As Boolean

        Dim bDokumentiPateka() As String
        Dim PatekaTemp As String = Zemi.ZemiKonfig("PatekaTemp")

        Try
            If PodigniPatekiArhDokument(Delov_God, Arh_Broj, PodBroevi, cnTek, PatekaTemp, bDokumentiPateka) Then
                If bDokumentiPateka IsNot Nothing Then
                    Dim Pateka As String
                    For Each Pateka In bDokumentiPateka
                        ' Entries left Nothing by ZacuvajLokalno compare equal to "" in VB, so
                        ' documents that were never written are skipped here.
                        If Pateka <> "" Then
                            Application.DoEvents()
                            ' Opens the written file with whatever program the system associates
                            ' with its extension.
                            Process.Start(Pateka)
                        End If
                    Next
                End If

                PodigniArhivskiDokument = True
            Else
                PodigniArhivskiDokument = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Succeeds only if at least one record was read and the local save reported success; an empty
    ''' record array or a failed read gives False.
    ''' </summary>
    Private Shared Function PodigniPatekiArhDokument(ByVal Delov_God As String, ByVal Arh_Broj As String, ByVal PodBroevi As String, ByVal cnTek As SqlClient.SqlConnection, ByVal patekaLocal As String, ByRef bDokumentiPateka() As String) As Boolean

        ' Declared with upper bound -1 (zero elements) so UBound below can detect that nothing was
        ' filled in.
        Dim DrugiDokumenti(-1) As ArhDokument

        If PodigniArhDokument(Delov_God, Arh_Broj, PodBroevi, cnTek, DrugiDokumenti) Then
            If Not UBound(DrugiDokumenti) < 0 Then
                If Not ZacuvajLokalno(DrugiDokumenti, patekaLocal, bDokumentiPateka) Then
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills bDokumenti with one slot per returned row and returns True only when at least one row
    ''' yielded bytes.
    ''' </summary>
    Private Shared Function PodigniArhDokument(ByVal Delov_God As String, ByVal Arh_Broj As String, ByVal PodBroevi As String, ByVal cnTek As SqlClient.SqlConnection, ByRef bDokumenti() As ArhDokument) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim cDataSet As New DataSet
        Dim cDataAdapt As SqlClient.SqlDataAdapter
        PodigniArhDokument = True

        Dim i, brDoc As Int32

        brDoc = 0

        With cmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniArhDokSoSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Delov_God))
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Arh_Broj))
            .Parameters.Add(New SqlClient.SqlParameter("@PodBroevi", PodBroevi))
        End With

        Try
            cDataAdapt = New SqlClient.SqlDataAdapter(cmd)
            cDataAdapt.Fill(cDataSet)
            ' No result table, or a table with zero rows, both end in False: the first directly,
            ' the second through brDoc staying 0.
            If cDataSet.Tables.Count > 0 Then
                If cDataSet.Tables(0).Rows.Count > 0 Then
                    ReDim bDokumenti(cDataSet.Tables(0).Rows.Count - 1)
                    With cDataSet.Tables(0)
                        For i = 0 To .Rows.Count - 1
                            ' Rows with stored bytes win over the path; a row with neither bytes
                            ' nor a path starting with "ftp" keeps a default record that
                            ' ZacuvajLokalno later skips.
                            If .Rows(i)("SlikaDoc") IsNot DBNull.Value Then
                                bDokumenti(i).PatekaDokLocal = ObjVoStr(.Rows(i)("PatekaDoc"))
                                bDokumenti(i).PodatokDok = CType(.Rows(i)("SlikaDoc"), Byte())
                                brDoc += 1
                            ElseIf ObjVoStr(.Rows(i)("PatekaDoc")).StartsWith("ftp") Then
                                ' Datotekata e na FTP serverot (TekParam.DaliFtp = "D")
                                bDokumenti(i).PatekaDokLocal = ObjVoStr(.Rows(i)("PatekaDoc"))
                                bDokumenti(i).PodatokDok = PrezemiFTP(bDokumenti(i).PatekaDokLocal)
                                brDoc += 1
                            End If
                        Next
                    End With

                End If
            Else
                PodigniArhDokument = False
            End If
            ' brDoc counts only usable rows, so a result made up only of empty rows still counts
            ' as a failure.
            If brDoc = 0 Then
                PodigniArhDokument = False
            End If
        Catch ex As Exception
            Try
                PodigniArhDokument = False
                MsgBox(ex.Message)
            Catch ex3 As Exception
            End Try
        End Try

        Return PodigniArhDokument

    End Function

    ''' <summary>
    ''' Downloads an ftp URL through a temporary file and returns its bytes. The URL's Authority
    ''' (host and optional port) picks the server, its path minus the leading slash names the remote
    ''' file, and the login comes from the TekParam keys "username" and "pass".
    ''' </summary>
    Private Shared Function PrezemiFTP(ByVal PatekaFTP As String) As Byte()
        Dim Adresa As New Uri(PatekaFTP)
        Dim Privremeno As String = IO.Path.GetTempFileName()
        Dim Ftp As New Utilities.FTP.wFtpClient(Adresa.Authority, TekParam.ZemiStr("username"), TekParam.ZemiStr("pass"))
        Ftp.Download(Adresa.AbsolutePath.TrimStart("/"c), Privremeno, True)
        PrezemiFTP = IO.File.ReadAllBytes(Privremeno)
        ' The temp file exists only between the download and the read.
        IO.File.Delete(Privremeno)
    End Function

    ''' <summary>
    ''' Writes each record that has bytes into PatekaTemp &amp; "ArhTempDoc\", records the written
    ''' path in PatekaDokTemp, and sets the same index in ZacuvaniPateki. A write failure on one
    ''' record shows a message and moves on, and the function still returns True.
    ''' </summary>
    Private Shared Function ZacuvajLokalno(ByVal DrugiDokumenti() As ArhDokument, ByVal PatekaTemp As String, ByRef ZacuvaniPateki() As String) As Boolean

        ZacuvajLokalno = False
        Dim gen As New Random()

        Try
            Dim j As Integer = UBound(DrugiDokumenti)
            If j < 0 Then
                Return False
            End If

            Dim i As Integer
            Dim FNDel As String
            Dim BroEl As Integer
            Dim raboten As Boolean

            Dim BajtTekst() As Byte
            Dim dolzPak As Integer
            Dim vlst As IO.MemoryStream
            Dim TokDat As IO.Stream

            ' PatekaTemp is joined by plain concatenation, so it must already end with a path
            ' separator.
            If Not IO.Directory.Exists(PatekaTemp & "ArhTempDoc") Then
                IO.Directory.CreateDirectory(PatekaTemp & "ArhTempDoc")
            End If

            Dim PatekaStartTemp As String = PatekaTemp & "ArhTempDoc\"

            For i = 0 To j
                If DrugiDokumenti(i).PodatokDok Is Nothing Then
                    Continue For
                End If
                FNDel = IO.Path.GetFileName(DrugiDokumenti(i).PatekaDokLocal)
                ' When the stored path has no file name, a random name such as "ArhDok123456" is
                ' used. Two records with the same file name write to the same file, and the later
                ' one overwrites the earlier.
                If FNDel.Trim = "" Then
                    BroEl = gen.Next
                    FNDel = "ArhDok" & BroEl.ToString
                End If
                Try
                    dolzPak = 1024
                    vlst = New IO.MemoryStream(DrugiDokumenti(i).PodatokDok)
                    TokDat = IO.File.Create(PatekaStartTemp & FNDel)
                    ' ReDim with upper bound 1024 makes 1025 bytes; only the first 1024 are used
                    ' per read, so a 3000-byte document is copied as 1024, 1024 and 952 bytes.
                    ReDim BajtTekst(dolzPak)
                    raboten = True
                    Do While (raboten)
                        Dim bProcit As Integer = vlst.Read(BajtTekst, 0, dolzPak)
                        If bProcit > 0 Then
                            TokDat.Write(BajtTekst, 0, bProcit)
                            raboten = True
                        Else
                            raboten = False
                        End If
                    Loop
                    vlst.Close()
                    TokDat.Close()

                    DrugiDokumenti(i).PatekaDokTemp = PatekaStartTemp & FNDel
                    ' The array is only extended up to the current index, so slots of skipped or
                    ' failed records before it stay Nothing.
                    ReDim Preserve ZacuvaniPateki(i)
                    ZacuvaniPateki(i) = PatekaStartTemp & FNDel

                Catch ex As Exception
                    If TokDat IsNot Nothing Then TokDat.Close()
                    MsgBox("Nemozam da zazuvam privremeno : " & ex.Message)
                End Try
            Next

            ZacuvajLokalno = True
        Catch ex As Exception
            ZacuvajLokalno = False
            MsgBox(ex.Message)
        End Try

    End Function
End Class
