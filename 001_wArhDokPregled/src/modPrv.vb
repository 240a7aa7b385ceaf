' Opens a viewer form (MaskPregled) for a set of archive documents chosen on the command line.
' Main reads prefixed arguments into module fields. If year, archive number and sub-numbers are
' all given, ZemiDokumenti calls PodigniDrugiDoc to load the record's files into bDokumenti,
' writes each to a temp folder and hands their paths to the form. Otherwise the form gets the
' semicolon list from D=. bDokumenti and bImaDokumenti are shared state that PodigniDrugiDoc fills
' and ZemiDokumenti reads afterwards.
Imports System.Data.SqlClient

Public Module modPrv
    Dim wPatekaExe As String
    Dim wNaslov As String

    Dim bGodina As String
    Dim bArhBroj As String
    Dim bPodBroevi As String

    Public Structure ArhDokument
        Dim PatekaDokLocal As String
        Dim PatekaDokWeb As String
        Dim PodatokDok As Byte()
        Dim PatekaDokTemp As String
    End Structure

    Dim bDokumenti() As ArhDokument

    Dim bImaDokumenti As Boolean = False

    <STAThread()>
    Sub Main()
        Dim strDocIds() As String
        Dim strParams() As String
        Dim Param As String

        Dim strAktiven As Boolean = True

        strParams = System.Environment.GetCommandLineArgs()

        Dim frmNov As MaskPregled

        For Each Param In strParams
            ' Skips arguments with no value after the two-character prefix: "G=" alone is ignored,
            ' while "G=5" (length 3) is read.
            If ((Param.Trim).Length > 2) Then
                If Param.StartsWith("G=") Then
                    bGodina = Param.Substring(2)
                ElseIf Param.StartsWith("B=") Then
                    bArhBroj = Param.Substring(2)
                ElseIf Param.StartsWith("P=") Then
                    bPodBroevi = Param.Substring(2)
                ElseIf Param.StartsWith("E=") Then
                    wPatekaExe = Param.Substring(2)
                ElseIf Param.StartsWith("N=") Then
                    wNaslov = Param.Substring(2)
                ElseIf Param.StartsWith("D=") Then
                    ' Splits on semicolons and keeps empty entries, so "D=a;;b" gives three ids,
                    ' the middle one empty.
                    strDocIds = Param.Substring(2).Split(";"c)
                End If
            End If
        Next


        If strAktiven Then
            If wPatekaExe Is Nothing OrElse wPatekaExe.Trim = "" Then
                ' Falls back to the startup folder with a trailing separator.
                wPatekaExe = Application.StartupPath & IO.Path.DirectorySeparatorChar
            End If

            Try
                ' So G=, B= i P= se prikazuvaat dokumentite zacuvani kon toj arhivski zapis.
                If bGodina <> "" AndAlso bArhBroj <> "" AndAlso bPodBroevi <> "" Then
                    ' Replaces any D= list. It is Nothing when the record has no files or loading
                    ' failed.
                    strDocIds = ZemiDokumenti()
                End If
                ' The form gets the exe folder, the title and the document list, which may be
                ' Nothing.
                frmNov = New MaskPregled(wPatekaExe, wNaslov, strDocIds)
                frmNov.ShowDialog()
            Catch wExem As Exception
                ' Errors from the database or temp-file steps end up here and are only shown in a
                ' message box.
                MsgBox(wExem.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The record's stored files (arh_PodigniDrugiDoc), each written to a temp file
    ''' (PatekaDokTemp); their paths, as a D= list gives them. Nothing when there are none.
    ''' </summary>
    Private Function ZemiDokumenti() As String()
        Dim b As New SqlConnectionStringBuilder(My.Settings.KonString)
        Dim Porta As String = Environment.GetEnvironmentVariable("ARHIVA_TDS_PORT")
        ' Replaces only the port: with DataSource "srv,1433" and the variable set to 5000, it
        ' becomes "srv,5000".
        If Not String.IsNullOrEmpty(Porta) Then b.DataSource = b.DataSource.Split(","c)(0) & "," & Porta
        Using cnTek As New SqlConnection(b.ConnectionString)
            cnTek.Open()
            PodigniDrugiDoc(bGodina, bArhBroj, bPodBroevi, cnTek)
        End Using
        If Not bImaDokumenti Then Return Nothing
        Dim Papka As String = IO.Path.Combine(IO.Path.GetTempPath(), "ArhTempDoc")
        IO.Directory.CreateDirectory(Papka)
        Dim Pateki(UBound(bDokumenti)) As String
        For i As Integer = 0 To UBound(bDokumenti)
            ' The file is named by the name part of the stored path. Two rows with the same file
            ' name share one temp file, and the later row's bytes win.
            bDokumenti(i).PatekaDokTemp = IO.Path.Combine(Papka, IO.Path.GetFileName(bDokumenti(i).PatekaDokLocal))
            IO.File.WriteAllBytes(bDokumenti(i).PatekaDokTemp, bDokumenti(i).PodatokDok)
            Pateki(i) = bDokumenti(i).PatekaDokTemp
        Next
        Return Pateki
    End Function

    Private Function PodigniDrugiDoc(ByVal pDelov_god As String, ByVal pArh_Broj As String, ByVal pPodBroevi As String,
                                         ByVal cnTek As SqlConnection) As Boolean
        Dim cm As New SqlCommand
        Dim ds As New DataSet


        With cm
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniDrugiDoc"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", pPodBroevi))
        End With

        Try
            Dim da As New SqlDataAdapter(cm)
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Dim i As Integer
                    ' The flag is only set to True here. A result with a table but no rows leaves
                    ' it at its earlier value.
                    bImaDokumenti = True
                    ReDim bDokumenti(ds.Tables(0).Rows.Count - 1)
                    With ds.Tables(0)
                        For i = 0 To .Rows.Count - 1
                            bDokumenti(i).PatekaDokLocal = ObjVoStr(.Rows(i).Item("PatekaDoc"))
                            ' A SlikaDoc value that is not binary, such as DBNull, throws. The
                            ' Catch then clears the flag, so ZemiDokumenti returns Nothing.
                            bDokumenti(i).PodatokDok = CType(.Rows(i).Item("SlikaDoc"), Byte())
                        Next
                    End With
                End If
            Else
                bImaDokumenti = False
            End If
        Catch exp As Exception
            bImaDokumenti = False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Turns a database null into "" and passes any other value through Convert.ToString.
    ''' </summary>
    Public Function ObjVoStr(ByVal Sto As Object) As String
        If (Sto Is DBNull.Value) Then
            Return ""
        Else
            Return Convert.ToString(Sto)
        End If
    End Function
End Module
