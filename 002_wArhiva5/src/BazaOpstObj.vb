Imports System.Data.SqlClient

''' <summary>
''' Osnova na podatocnite objekti (eden red od tabela): podiganje po kluc, nov, izmena i brisenje
''' preku procedurite na izvedenata klasa, so Dodatno... cekorite vo ista transakcija.
''' </summary>
Public Class BazaOpstObj

    ''' <summary>
    ''' Nedefiniran until a load, Postoecki after a found record or a successful save, and Nov after
    ''' a missing code loaded with PostoiNepostoi. Izvrsi picks insert or update from it, and a
    ''' delete puts it back to Nedefiniran.
    ''' </summary>
    Protected eSostojba As SostDataObj = SostDataObj.Nedefiniran
    ''' <summary>
    ''' Derived setters set it only through ObrabCepnat. Odnovo clears it, as does every load that
    ''' ends in Postoecki or Nov and every successful save.
    ''' </summary>
    Private bCepnat As Boolean

    Public Sub New()
    End Sub

    Public ReadOnly Property Sostojba() As SostDataObj
        Get
            Return eSostojba
        End Get
    End Property

    ''' <summary>Dali podatocite se smeneti od poslednoto podiganje.</summary>
    Public ReadOnly Property Cepnat() As Boolean
        Get
            Return bCepnat
        End Get
    End Property

#Region " Za izvedenite klasi "
    ''' <summary>
    ''' Each hook does nothing or returns True by default, so a derived class overrides only the
    ''' steps its table needs.
    ''' </summary>
    Public Overridable Function InternoIme() As String
        Return ""
    End Function
    Protected Overridable Sub KlucReset()
    End Sub
    Public Overridable Sub DrugoReset()
    End Sub
    Protected Overridable Sub SmestiKluc(ByVal Sifra As String)
    End Sub
    Protected Overridable Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub
    Protected Overridable Sub DodatnoRaise()
    End Sub
    Protected Overridable Sub ParamNov(ByVal MojCmd As SqlCommand)
    End Sub
    Protected Overridable Sub ParamIzm(ByVal MojCmd As SqlCommand)
    End Sub
    Protected Overridable Sub ParamBrisi(ByVal MojCmd As SqlCommand)
    End Sub
    ''' <summary>
    ''' There is one overload per Podigni overload. The Boolean one is for classes that build the
    ''' key from their own fields.
    ''' </summary>
    Protected Overridable Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
    End Sub
    Protected Overridable Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sifra As String)
    End Sub
    Protected Overridable Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sifra As Integer)
    End Sub
    Protected Overridable Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
    End Sub
    Public Overridable Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Return True
    End Function
    Public Overridable Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
    Protected Overridable Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return True
    End Function
    Protected Overridable Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return True
    End Function
    Protected Overridable Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return True
    End Function
    Protected Overridable Sub PodigniDodatno(ByVal cnTek As SqlConnection)
    End Sub
#End Region

    ''' <summary>
    ''' Prazna sostojba: bez kluc, bez podatoci, nedefiniran.
    ''' </summary>
    Public Sub Odnovo()
        ' The key is cleared before DrugoReset, so a derived DrugoReset that raises an event
        ' already shows an empty key to its subscribers.
        KlucReset()
        DrugoReset()
        eSostojba = SostDataObj.Nedefiniran
        bCepnat = False
    End Sub

    Protected Sub ObrabCepnat(ByVal Cepnat As Boolean)
        bCepnat = Cepnat
    End Sub

    ''' <summary>
    ''' Every command is bound to cn and runs as a stored procedure. Nothing here opens cn, so it
    ''' has to be open before any load or save.
    ''' </summary>
    Private Function NovaKomanda() As SqlCommand
        Dim MojCmd As New SqlCommand
        MojCmd.Connection = cn
        MojCmd.CommandType = CommandType.StoredProcedure
        Return MojCmd
    End Function

    ''' <summary>
    ''' The result says whether the row was found, not whether the call worked. When the code is
    ''' missing, no error occurred and PostoiNepostoi was asked for, SmestiKluc keeps the requested
    ''' code; Zavrsi then clears the other fields and marks the record Nov.
    ''' </summary>
    Public Function Podigni(ByVal Sifra As String, ByVal Opc As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim MojCmd As SqlCommand = NovaKomanda()
        ParamPodigni(MojCmd, Sifra)
        Dim Najden As Boolean = Citaj(MojCmd, True, NasaGreska)
        If Not Najden AndAlso Opc = PodigniOpcii.PostoiNepostoi AndAlso NasaGreska.Poraka = "" Then SmestiKluc(Sifra)
        Return Zavrsi(Najden, Opc, NasaGreska)
    End Function

    Public Function Podigni(ByVal Sifra As Integer, ByVal Opc As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim MojCmd As SqlCommand = NovaKomanda()
        ParamPodigni(MojCmd, Sifra)
        Dim Najden As Boolean = Citaj(MojCmd, True, NasaGreska)
        If Not Najden AndAlso Opc = PodigniOpcii.PostoiNepostoi AndAlso NasaGreska.Poraka = "" Then SmestiKluc(Sifra)
        Return Zavrsi(Najden, Opc, NasaGreska)
    End Function

    ''' <summary>
    ''' SebePodigni = kluc od sopstvenite polinja (togas klucnite koloni ne se citaat), inaku od
    ''' vrednostite sto izvedenata klasa gi dala.
    ''' </summary>
    Protected Function Podigni(ByVal SebePodigni As Boolean, ByVal Opc As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim MojCmd As SqlCommand = NovaKomanda()
        ParamPodigni(MojCmd, SebePodigni)
        Return Zavrsi(Citaj(MojCmd, Not SebePodigni, NasaGreska), Opc, NasaGreska)
    End Function

    ''' <summary>
    ''' The message is cleared first, so a non-empty message afterwards means an SqlException was
    ''' caught. Only the first row is read, and other exception types are not caught.
    ''' </summary>
    Private Function Citaj(ByVal MojCmd As SqlCommand, ByVal DaliSifra As Boolean, ByRef NasaGreska As Greski) As Boolean
        NasaGreska.Poraka = ""
        Try
            Using sqlRead As SqlDataReader = MojCmd.ExecuteReader()
                If Not sqlRead.Read() Then Return False
                Smesti(sqlRead, DaliSifra)
                Return True
            End Using
        Catch ex As SqlException
            NasaGreska.Poraka = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Found: Postoecki, Cepnat cleared, extra data loaded. SQL error: state and fields stay as
    ''' they were and the message is kept. Missing with PostoiNepostoi: fields cleared, state Nov.
    ''' Missing otherwise: the not-found message is set and the state is left unchanged.
    ''' DodatnoRaise runs in every case.
    ''' </summary>
    Private Function Zavrsi(ByVal Najden As Boolean, ByVal Opc As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        If Najden Then
            eSostojba = SostDataObj.Postoecki
            bCepnat = False
            PodigniDodatno(cn)
        ElseIf NasaGreska.Poraka <> "" Then
        ElseIf Opc = PodigniOpcii.PostoiNepostoi Then
            DrugoReset()
            eSostojba = SostDataObj.Nov
            bCepnat = False
        Else
            NasaGreska.Poraka = resTek.GetStrRob("nepostoi-zapis")
        End If
        DodatnoRaise()
        Return Najden
    End Function

    ''' <summary>
    ''' Nov ili izmenet zapis (spored sostojbata), so Dodatno... na istata komanda, vo edna transakcija.
    ''' </summary>
    Public Function Zacuvaj(ByRef NasaGreska As Greski) As Boolean
        Return Izvrsi(False, NasaGreska)
    End Function

    Public Function Brisi(ByRef NasaGreska As Greski) As Boolean
        Return Izvrsi(True, NasaGreska)
    End Function

    ''' <summary>
    ''' Nothing is written when the state is Nedefiniran, and a delete needs Postoecki. For example,
    ''' Brisi on a Nov record only sets the not-found message.
    ''' </summary>
    Private Function Izvrsi(ByVal DaliBrisi As Boolean, ByRef NasaGreska As Greski) As Boolean
        NasaGreska.Poraka = ""
        If eSostojba = SostDataObj.Nedefiniran OrElse (DaliBrisi AndAlso eSostojba <> SostDataObj.Postoecki) Then
            NasaGreska.Poraka = resTek.GetStrRob("nepostoi-zapis")
            Return False
        End If
        Dim MojCmd As SqlCommand = NovaKomanda()
        ' BeginTransaction is outside the Try, so a failure to start it reaches the caller without
        ' a message in NasaGreska.
        Dim tn As SqlTransaction = cn.BeginTransaction()
        MojCmd.Transaction = tn
        Dim Uspeh As Boolean
        ' Any exception, including one from a Dodatno step, is caught here. A Dodatno step that
        ' returns False is treated the same way and rolls back with the generic message.
        Try
            If DaliBrisi Then
                ParamBrisi(MojCmd)
                MojCmd.ExecuteNonQuery()
                Uspeh = DodatnoBrisi(MojCmd)
            ElseIf eSostojba = SostDataObj.Nov Then
                ParamNov(MojCmd)
                MojCmd.ExecuteNonQuery()
                Uspeh = DodatnoNov(MojCmd)
            Else
                ParamIzm(MojCmd)
                MojCmd.ExecuteNonQuery()
                Uspeh = DodatnoIzm(MojCmd)
            End If
        Catch ex As Exception
            NasaGreska.Poraka = ex.Message
            Uspeh = False
        End Try
        If Uspeh Then
            tn.Commit()
            ' After a delete the key and fields stay in memory, but the state is Nedefiniran. A
            ' second Brisi or a Zacuvaj is therefore refused until the object is loaded again.
            eSostojba = IIf(DaliBrisi, SostDataObj.Nedefiniran, SostDataObj.Postoecki)
            bCepnat = False
        Else
            tn.Rollback()
            If NasaGreska.Poraka = "" Then NasaGreska.Poraka = resTek.GetStrRob("neuspesno")
        End If
        Return Uspeh
    End Function

End Class
