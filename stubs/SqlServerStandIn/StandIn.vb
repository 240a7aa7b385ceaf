' SqlServerStandIn: a stand-in for Microsoft SQL Server, which can't be had on this machine. It listens on 127.0.0.1,
' speaks SQL Server's wire protocol (TDS 7.4, unencrypted) to System.Data.SqlClient and hands every call on to MariaDB
' through MySqlConnector, which does the real work. Each client connection logs in to MariaDB with the user, password
' and database of its LOGIN7 and gets its own MariaDB connection. A stored-procedure call (RPC) becomes CALL, the
' parameter @X matched to the procedure's p_X (unsent ones get NULL); output parameters come back as RETURNVALUE and
' the OUT parameter p_RETURN_VALUE as the return status. A text batch is passed through unchanged. Transactions map to
' START TRANSACTION / COMMIT / ROLLBACK, MariaDB errors to TDS ERROR tokens with their message and number.
' Run: dotnet SqlServerStandIn.dll --listen 127.0.0.1:1433 --mariadb 127.0.0.1:3307

Module Program
    Sub Main(args As String())
        Dim Slusaj = "127.0.0.1:1433", Baza = "127.0.0.1:3307"
        For i = 0 To args.Length - 2
            If args(i) = "--listen" Then Slusaj = args(i + 1)
            If args(i) = "--mariadb" Then Baza = args(i + 1)
        Next
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim s = Slusaj.Split(":"c), b = Baza.Split(":"c)
        Dim Lis As New TcpListener(IPAddress.Parse(s(0)), CInt(s(1)))
        Lis.Start()
        Console.WriteLine("SqlServerStandIn: TDS on " & Slusaj & ", MariaDB on " & Baza)
        Do
            Dim v As New Veza(Lis.AcceptTcpClient(), b(0), CUInt(b(1)))
            Dim t As New Thread(AddressOf v.Rabota) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

' A TDS type: token, length (&HFFFF = PLP), precision and scale.
Class Tip
    Public Kod, Dolz, Prec, Skala As Integer
    Sub New(k As Integer, d As Integer, Optional s As Integer = 0)
        Kod = k : Dolz = d : Prec = 38 : Skala = s
    End Sub
End Class

Class Param
    Public Ime As String, Izlez As Boolean, Tip As Tip, Vrednost As Object, Prom As String
End Class

Class Poraka
    Public Tip, Status As Byte, Pod As Byte()
End Class

' One client connection with its MariaDB connection.
Class Veza
    Shared ReadOnly Kolacija As Byte() = {&H19, &H4, &HD0, 0, 0} ' Cyrillic_General_CI_AS: VARCHAR in code page 1251
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Shared Brojac As Long
    Const Server = "SqlServerStandIn"
    ReadOnly Klient As TcpClient, Tok As NetworkStream, Host As String, Port As UInteger
    ReadOnly Vlez As New BlockingCollection(Of Poraka)
    Dim Con As MySqlConnection, Tekovna As MySqlCommand, Prekin As Boolean, Tx As Long
    Dim Buf(4095) As Byte, N As Integer = 8, BrPaket As Integer

    Sub New(k As TcpClient, h As String, p As UInteger)
        Klient = k : Tok = k.GetStream() : Host = h : Port = p : k.NoDelay = True
    End Sub

    ' Reads the client's messages; an attention (cancel) stops the MariaDB command at once.
    Sub Citaj()
        Try
            Dim h(7) As Byte
            Do
                Dim ms As New MemoryStream, m As New Poraka, prv = True
                Do
                    Tok.ReadExactly(h, 0, 8)
                    If prv Then m.Tip = h(0) : m.Status = h(1) : prv = False
                    Dim d((CInt(h(2)) << 8 Or h(3)) - 9) As Byte
                    Tok.ReadExactly(d, 0, d.Length) : ms.Write(d, 0, d.Length)
                Loop Until (h(1) And 1) <> 0
                m.Pod = ms.ToArray()
                If m.Tip = 6 Then Prekin = True : Otkazi()
                Vlez.Add(m)
            Loop
        Catch
            Prekin = True : Otkazi()
        End Try
        Vlez.CompleteAdding()
    End Sub

    Sub Otkazi()
        Try
            Tekovna?.Cancel()
        Catch
        End Try
    End Sub

    Sub Rabota()
        Dim t As New Thread(AddressOf Citaj) With {.IsBackground = True}
        t.Start()
        Try
            For Each m In Vlez.GetConsumingEnumerable()
                Try
                    If (m.Status And 8) <> 0 AndAlso Con IsNot Nothing Then Con.ResetConnectionAsync().GetAwaiter().GetResult()
                    Select Case m.Tip
                        Case &H12 : Bajti({0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, &HB, &HB8, 0, 0, 2, 0, 0})
                        Case &H10 : If Not Login(m.Pod) Then Exit For
                        Case 1 : Paket(m.Pod)
                        Case 3 : Rpc(m.Pod)
                        Case &HE : Tm(m.Pod)
                        Case 6 : Prekin = False : Done(&HFD, &H20, 0, 0)
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Greska(If(TypeOf ex Is MySqlException, CType(ex, MySqlException).Number, 50000), ex.Message, "")
                    Done(&HFD, 2, 0, 0)
                End Try
                If N > 8 Then Isprati(True)
                If Con IsNot Nothing AndAlso Con.State <> ConnectionState.Open Then Exit For
            Next
        Catch ex As Exception
            Console.Error.WriteLine("SqlServerStandIn: " & ex.Message)
        Finally
            Otkazi()
            Con?.Dispose()
            Klient.Close()
        End Try
    End Sub

    Function Login(p As Byte()) As Boolean
        Dim Pole = Function(o As Integer) Encoding.Unicode.GetString(p, Cit16(p, o), 2 * Cit16(p, o + 2))
        Dim pw = New ArraySegment(Of Byte)(p, Cit16(p, 44), 2 * Cit16(p, 46)).Select(Function(x) CByte((((x Xor &HA5) << 4) Or ((x Xor &HA5) >> 4)) And &HFF)).ToArray()
        Dim Korisnik = Pole(40), Golem = BitConverter.ToInt32(p, 8)
        Dim csb As New MySqlConnectionStringBuilder With {.Server = Host, .Port = Port, .UserID = Korisnik,
            .Password = Encoding.Unicode.GetString(pw), .Database = Pole(68), .AllowUserVariables = True,
            .GuidFormat = MySqlGuidFormat.None, .ConvertZeroDateTime = True, .Pooling = False,
            .SslMode = MySqlSslMode.None, .DefaultCommandTimeout = 0}
        Try
            Con = New MySqlConnection(csb.ConnectionString)
            Con.Open()
        Catch ex As MySqlException
            Con = Nothing
            Greska(18456, "Login failed for user '" & Korisnik & "'. " & ex.Message, "", 14)
            Done(&HFD, 2, 0, 0)
            Isprati(True)
            Return False
        End Try
        If Golem < 512 OrElse Golem > 32767 Then Golem = 4096
        Env(1, If(Con.Database, "master"), "master")
        B(&HE3) : U16(8) : B(7) : B(5) : Bajti(Kolacija) : B(0)
        Env(4, Golem.ToString(), "4096")
        B(&HAD) : U16(10 + 2 * Server.Length) : B(1) : Bajti({&H74, 0, 0, 4}) : BTekst(Server) : Bajti({11, 0, &HB, &HB8})
        Done(&HFD, 0, 0, 0)
        Isprati(True)
        ReDim Buf(Golem - 1)
        Return True
    End Function

    ' SQL batch: passed through unchanged.
    Sub Paket(p As Byte())
        Dim i = BitConverter.ToInt32(p, 0), ra As Integer
        Dim ok = Izvrsi(New MySqlCommand(Encoding.Unicode.GetString(p, i, p.Length - i), Con), &HFD, ra, "")
        Done(&HFD, If(ok, If(ra >= 0, &H10, 0), 2), &HC5, Math.Max(ra, 0))
    End Sub

    ' Transaction manager request: begin, commit, rollback.
    Sub Tm(p As Byte())
        Dim i = BitConverter.ToInt32(p, 0), Vid = Cit16(p, i)
        If Vid = 5 Then ' begin, with the isolation level of BeginTransaction (0 = unspecified)
            Dim Nivo = {"", "READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SERIALIZABLE"}
            ' Only the levels 1 to 4 are applied here; level 5, which SqlClient sends for
            ' IsolationLevel.Snapshot and SQL Server runs as snapshot isolation, leaves MariaDB's
            ' level unchanged, as does 0.
            If p(i + 2) > 0 AndAlso p(i + 2) < 5 Then Mdb("SET TRANSACTION ISOLATION LEVEL " & Nivo(p(i + 2)))
            Mdb("START TRANSACTION")
            Tx = Interlocked.Increment(Brojac)
            B(&HE3) : U16(11) : B(8) : B(8) : I64(Tx) : B(0)
        ElseIf Vid = 7 OrElse Vid = 8 Then
            ' The transaction name that may follow the request is not read, so a rollback here
            ' always ends the whole transaction, where SQL Server, given the name of a save point,
            ' rolls back only to it.
            Mdb(If(Vid = 7, "COMMIT", "ROLLBACK"))
            B(&HE3) : U16(11) : B(Vid + 2) : B(0) : B(8) : I64(Tx)
            Tx = 0
        Else
            ' Other requests, the save point of SqlTransaction.Save and the
            ' distributed-transaction ones among them, are accepted by SQL Server, but here they
            ' end in the catch of Rabota as an ERROR token numbered 50000.
            Throw New NotSupportedException("Transaction manager request " & Vid)
        End If
        Done(&HFD, 0, 0, 0)
    End Sub

    Sub Mdb(sql As String)
        Using c As New MySqlCommand(sql, Con)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ' RPC: CALL of the procedure (or sp_executesql of a text with parameters).
    Sub Rpc(p As Byte())
        Dim i = BitConverter.ToInt32(p, 0), Ime As String, Par As New List(Of Param)
        Dim nl = Cit16(p, i)
        If nl = &HFFFF Then
            ' Of the procedures a client can name by number, only 10 (sp_executesql) is known
            ' here. Any other number becomes the name "#n" and is looked up and called like a
            ' stored procedure, while SQL Server runs its built-in one (sp_prepexec and the like).
            Ime = If(Cit16(p, i + 2) = 10, "sp_executesql", "#" & Cit16(p, i + 2)) : i += 4
        Else
            Ime = Encoding.Unicode.GetString(p, i + 2, 2 * nl) : i += 2 + 2 * nl
        End If
        i += 2
        While i < p.Length AndAlso p(i) < &H80
            Dim pr As New Param With {.Ime = Encoding.Unicode.GetString(p, i + 1, 2 * p(i))}
            i += 1 + 2 * p(i)
            pr.Izlez = (p(i) And 1) <> 0 : i += 1
            pr.Tip = CitajTip(p, i)
            pr.Vrednost = CitajVrednost(p, i, pr.Tip)
            Par.Add(pr)
        End While
        Dim ok As Boolean, ra As Integer, Vred As New Dictionary(Of String, Object), Vrati As String = Nothing
        Dim cmd As New MySqlCommand("", Con)
        If Ime = "sp_executesql" Then
            cmd.CommandText = CStr(Par(0).Vrednost)
            For Each pr In Par.Skip(2)
                cmd.Parameters.AddWithValue(pr.Ime, pr.Vrednost)
            Next
            ok = Izvrsi(cmd, &HFF, ra, Ime)
        Else
            Dim Def As New List(Of (Ime As String, Nacin As String))
            Using c As New MySqlCommand("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS " &
                    "WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @n AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", Con)
                c.Parameters.AddWithValue("@n", Ime)
                Using r = c.ExecuteReader()
                    While r.Read()
                        Def.Add((r.GetString(0), r.GetString(1)))
                    End While
                End Using
            End Using
            Dim Ist = Function(d As String, pr As Param) String.Equals(d, "p_" & pr.Ime.TrimStart("@"c), StringComparison.OrdinalIgnoreCase)
            Dim Visok = Par.FirstOrDefault(Function(pr) Not Def.Any(Function(d) Ist(d.Ime, pr)))
            If Visok IsNot Nothing Then
                Greska(8145, Visok.Ime & " is not a parameter for procedure " & Ime & ".", Ime)
            Else
                Dim Arg As New List(Of String), Post As New List(Of String)
                For k = 0 To Def.Count - 1
                    Dim d = Def(k), pr = Par.FirstOrDefault(Function(x) Ist(d.Ime, x))
                    ' A declared parameter the client did not send is passed as NULL. SQL Server
                    ' would use the procedure's declared default instead, or refuse the call when
                    ' there is none.
                    cmd.Parameters.AddWithValue("@v" & k, If(pr Is Nothing, DBNull.Value, pr.Vrednost))
                    If d.Nacin <> "IN" OrElse (pr IsNot Nothing AndAlso pr.Izlez) Then
                        Post.Add("@_tds" & k & " = @v" & k) : Arg.Add("@_tds" & k)
                        If pr IsNot Nothing Then pr.Prom = "@_tds" & k
                        If d.Ime.Equals("p_RETURN_VALUE", StringComparison.OrdinalIgnoreCase) Then Vrati = "@_tds" & k
                    Else
                        Arg.Add("@v" & k)
                    End If
                Next
                cmd.CommandText = If(Post.Count > 0, "SET " & String.Join(", ", Post) & "; ", "") &
                    "CALL `" & Ime.Replace("`", "``") & "`(" & String.Join(", ", Arg) & ")"
                ok = Izvrsi(cmd, &HFF, ra, Ime)
                If ok AndAlso Post.Count > 0 Then
                    Using c As New MySqlCommand("SELECT " & String.Join(", ", Arg.Where(Function(a) a.StartsWith("@_"))), Con), r = c.ExecuteReader()
                        r.Read()
                        For k = 0 To r.FieldCount - 1
                            Vred(r.GetName(k)) = r.GetValue(k)
                        Next
                    End Using
                End If
            End If
        End If
        If ok Then
            B(&H79) : I32(If(Vrati Is Nothing OrElse TypeOf Vred(Vrati) Is DBNull, 0, Convert.ToInt32(Vred(Vrati), Inv)))
            For k = 0 To Par.Count - 1
                Dim pr = Par(k)
                If Not pr.Izlez Then Continue For
                Dim v = If(pr.Prom Is Nothing, pr.Vrednost, Vred(pr.Prom)), t = TipNazad(pr.Tip, v)
                B(&HAC) : U16(k) : BTekst(pr.Ime) : B(1) : I32(0) : U16(1) : TipInfo(t) : Vrednost(t, v)
            Next
        End If
        Done(&HFE, If(ok, If(ra >= 0, &H10, 0), 2), &HE0, Math.Max(ra, 0))
    End Sub

    ' Runs a MariaDB command and sends its result sets; on an error sends the ERROR token and returns False.
    Function Izvrsi(cmd As MySqlCommand, tok As Integer, ByRef ra As Integer, Ime As String) As Boolean
        Tekovna = cmd
        Try
            Using r = cmd.ExecuteReader()
                Do
                    If r.FieldCount > 0 Then
                        Dim Tipovi = r.GetColumnSchema().Select(Function(k) TipOd(k)).ToArray(), Red(Tipovi.Length - 1) As Object, n = 0L
                        B(&H81) : U16(Tipovi.Length)
                        For k = 0 To Tipovi.Length - 1
                            I32(0) : U16(1) : TipInfo(Tipovi(k)) : BTekst(r.GetName(k))
                        Next
                        While Not Prekin AndAlso r.Read()
                            r.GetValues(Red)
                            B(&HD1)
                            For k = 0 To Tipovi.Length - 1
                                Vrednost(Tipovi(k), Red(k))
                            Next
                            n += 1
                        End While
                        Done(tok, &H11, &HC1, n)
                    End If
                Loop While Not Prekin AndAlso r.NextResult()
                ra = r.RecordsAffected
            End Using
            Return Not Prekin
        Catch ex As Exception When Not TypeOf ex Is IOException
            If Not Prekin Then Greska(If(TypeOf ex Is MySqlException, CType(ex, MySqlException).Number, 50000), ex.Message, Ime)
            Return False
        Finally
            Tekovna = Nothing
        End Try
    End Function

    ' The TDS type of a MariaDB column.
    Shared Function TipOd(k As DbColumn) As Tip
        Select Case Type.GetTypeCode(k.DataType)
            Case TypeCode.Boolean : Return New Tip(&H68, 1)
            Case TypeCode.Byte : Return New Tip(&H26, 1)
            Case TypeCode.SByte, TypeCode.Int16 : Return New Tip(&H26, 2)
            Case TypeCode.UInt16, TypeCode.Int32 : Return New Tip(&H26, 4)
            Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64 : Return New Tip(&H26, 8)
            Case TypeCode.Single : Return New Tip(&H6D, 4)
            Case TypeCode.Double : Return New Tip(&H6D, 8)
            Case TypeCode.DateTime : Return New Tip(&H6F, 8)
            Case TypeCode.Decimal : Return New Tip(&H6A, 17, Math.Min(38, k.NumericScale.GetValueOrDefault()))
        End Select
        If k.DataType Is GetType(Byte()) Then Return New Tip(&HA5, &HFFFF)
        ' Columns of every other CLR type, times and GUIDs among them, go out as NVARCHAR text
        ' written by Convert.ToString, where SQL Server would send its own type for them.
        Return New Tip(&HE7, If(k.ColumnSize.GetValueOrDefault(Integer.MaxValue) <= 4000, 8000, &HFFFF))
    End Function

    ' The TDS type an output parameter comes back in, from the type the client sent.
    Shared Function TipNazad(t As Tip, v As Object) As Tip
        Select Case t.Kod
            Case &H26, &H68, &H6D : Return t
            Case &H6F : Return New Tip(&H6F, 8)
            Case &H6A, &H6C : Return New Tip(&H6A, 17, t.Skala)
            Case &HA5, &HAD, &H22 : Return New Tip(&HA5, &HFFFF)
        End Select
        Return New Tip(&HE7, If(TypeOf v Is String AndAlso CStr(v).Length > 4000, &HFFFF, 8000))
    End Function

    Shared Function CitajTip(p As Byte(), ByRef i As Integer) As Tip
        Dim t As New Tip(p(i), 0) : i += 1
        Select Case t.Kod
            Case &H26, &H68, &H6D, &H6F : t.Dolz = p(i) : i += 1
            Case &H6A, &H6C : t.Dolz = p(i) : t.Prec = p(i + 1) : t.Skala = p(i + 2) : i += 3
            Case &HE7, &HA7, &HAF, &HEF : t.Dolz = Cit16(p, i) : i += 7
            Case &HA5, &HAD : t.Dolz = Cit16(p, i) : i += 2
            Case &H22 : i += 4
            Case &H23, &H63 : i += 9
            Case Else : Throw New NotSupportedException("TDS type " & t.Kod & " in a parameter")
        End Select
        Return t
    End Function

    Shared Function CitajVrednost(p As Byte(), ByRef i As Integer, t As Tip) As Object
        Dim b As Byte()
        If t.Dolz = &HFFFF AndAlso t.Kod >= &HA5 Then ' PLP: total length, then chunks up to a zero one
            If BitConverter.ToInt64(p, i) = -1 Then i += 8 : Return DBNull.Value
            Dim ms As New MemoryStream : i += 8
            Do
                Dim c = BitConverter.ToInt32(p, i) : i += 4
                If c = 0 Then Exit Do
                ms.Write(p, i, c) : i += c
            Loop
            b = ms.ToArray()
        Else
            Dim l As Integer
            Select Case t.Kod
                Case &H22, &H23, &H63 : l = BitConverter.ToInt32(p, i) : i += 4
                Case &HE7, &HA7, &HAF, &HEF, &HA5, &HAD : l = Cit16(p, i) : i += 2 : If l = &HFFFF Then l = -1
                Case Else : l = p(i) : i += 1 : If l = 0 Then l = -1
            End Select
            If l < 0 Then Return DBNull.Value
            b = New Byte(l - 1) {} : Array.Copy(p, i, b, 0, l) : i += l
        End If
        Select Case t.Kod
            Case &H26 : Return If(b.Length = 1, b(0), If(b.Length = 2, BitConverter.ToInt16(b, 0), If(b.Length = 4, BitConverter.ToInt32(b), CObj(BitConverter.ToInt64(b, 0)))))
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(b.Length = 4, BitConverter.ToSingle(b, 0), CObj(BitConverter.ToDouble(b, 0)))
            Case &H6F
                If b.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Floor(BitConverter.ToUInt32(b, 4) / 0.3 + 0.5))
            Case &H6A, &H6C
                ReDim Preserve b(16)
                Return New Decimal(BitConverter.ToInt32(b, 1), BitConverter.ToInt32(b, 5), BitConverter.ToInt32(b, 9), b(0) = 0, CByte(t.Skala))
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(1251).GetString(b)
        End Select
        Return b
    End Function

    ' ---- writing the reply: tokens into packets of the agreed size ----
    Sub TipInfo(t As Tip)
        B(t.Kod)
        Select Case t.Kod
            Case &H26, &H68, &H6D, &H6F : B(t.Dolz)
            Case &H6A : B(17) : B(t.Prec) : B(t.Skala)
            Case &HE7 : U16(t.Dolz) : Bajti(Kolacija)
            Case &HA5 : U16(t.Dolz)
        End Select
    End Sub

    Sub Vrednost(t As Tip, v As Object)
        Dim Nul = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case t.Kod
            Case &HE7, &HA5
                Dim b As Byte() = Nothing
                If Not Nul Then b = If(t.Kod = &HA5, CType(v, Byte()), Encoding.Unicode.GetBytes(If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), Convert.ToString(v, Inv))))
                If t.Dolz <> &HFFFF Then
                    U16(If(Nul, &HFFFF, b.Length))
                ElseIf Nul Then
                    I64(-1)
                Else
                    I64(b.Length)
                    If b.Length > 0 Then I32(b.Length)
                    Bajti(b) : I32(0)
                    Return
                End If
                If Not Nul Then Bajti(b)
            Case Else
                If Nul Then B(0) : Return
                B(If(t.Kod = &H6A, 17, t.Dolz))
                Select Case t.Kod
                    Case &H26 : Dim x = BitConverter.GetBytes(Convert.ToInt64(v, Inv))
                        ReDim Preserve x(t.Dolz - 1)
                        Bajti(x)
                    Case &H68 : B(If(Convert.ToDecimal(v, Inv) <> 0, 1, 0))
                    Case &H6D : Bajti(If(t.Dolz = 4, BitConverter.GetBytes(Convert.ToSingle(v, Inv)), BitConverter.GetBytes(Convert.ToDouble(v, Inv))))
                    Case &H6F
                        Dim d = Convert.ToDateTime(v, Inv), Dani = (d.Date - New DateTime(1900, 1, 1)).Days
                        Dim Tik = CInt(Math.Floor(d.TimeOfDay.Ticks / 10000.0 * 0.3 + 0.5))
                        If Tik >= 25920000 Then Dani += 1 : Tik = 0
                        I32(Dani) : I32(Tik)
                    Case &H6A
                        Dim x = Convert.ToDecimal(v, Inv)
                        If t.Skala <= 28 Then x = Decimal.Round(x, t.Skala)
                        Dim bits = Decimal.GetBits(x)
                        Dim m = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                        m *= BigInteger.Pow(10, t.Skala - ((bits(3) >> 16) And &HFF))
                        Dim mb = m.ToByteArray()
                        ReDim Preserve mb(15)
                        B(If(x < 0, 0, 1)) : Bajti(mb)
                End Select
        End Select
    End Sub

    Sub Env(vid As Integer, novo As String, staro As String)
        B(&HE3) : U16(3 + 2 * (novo.Length + staro.Length)) : B(vid) : BTekst(novo) : BTekst(staro)
    End Sub

    Sub Done(tok As Integer, st As Integer, cmd As Integer, br As Long)
        B(tok) : U16(st) : U16(cmd) : I64(br)
    End Sub

    Sub Greska(broj As Integer, poraka As String, proc As String, Optional klasa As Integer = 16)
        If poraka.Length > 2000 Then poraka = poraka.Substring(0, 2000)
        B(&HAA) : U16(14 + 2 * (poraka.Length + Server.Length + proc.Length))
        I32(broj) : B(1) : B(klasa) : U16(poraka.Length) : Tekst(poraka) : BTekst(Server) : BTekst(proc) : I32(1)
    End Sub

    Sub B(x As Integer)
        If N = Buf.Length Then Isprati(False)
        Buf(N) = CByte(x And &HFF) : N += 1
    End Sub

    Sub Bajti(a As Byte())
        Dim i = 0
        While i < a.Length
            If N = Buf.Length Then Isprati(False)
            Dim k = Math.Min(a.Length - i, Buf.Length - N)
            Array.Copy(a, i, Buf, N, k) : N += k : i += k
        End While
    End Sub

    Sub U16(x As Integer)
        B(x) : B(x >> 8)
    End Sub

    Sub I32(x As Integer)
        Bajti(BitConverter.GetBytes(x))
    End Sub

    Sub I64(x As Long)
        Bajti(BitConverter.GetBytes(x))
    End Sub

    Sub Tekst(s As String)
        Bajti(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub BTekst(s As String)
        B(s.Length) : Tekst(s)
    End Sub

    ' Sends the buffer as one packet; kraj marks the last packet of the reply.
    Sub Isprati(kraj As Boolean)
        Buf(0) = 4 : Buf(1) = If(kraj, 1, 0) : Buf(2) = CByte(N >> 8) : Buf(3) = CByte(N And &HFF)
        ' Bytes 4 and 5 of the header are the session id, so every connection here reports the
        ' same id 51, while SQL Server gives each session its own.
        Buf(4) = 0 : Buf(5) = 51 : Buf(6) = CByte(BrPaket And &HFF) : Buf(7) = 0
        BrPaket += 1
        Tok.Write(Buf, 0, N) : N = 8
    End Sub

    Shared Function Cit16(p As Byte(), i As Integer) As Integer
        Return p(i) Or (CInt(p(i + 1)) << 8)
    End Function
End Class
