' Keeps a table of report field definitions and opens several archive reports. IzvIfc collects
' field codes with DodajPole between PocniPolnenje and ZavrsiPolnenje. ZavrsiPolnenje trims the
' array, builds a lowercase code-to-index map and fills text, font and two extra values from a
' language-specific XML file; lookups only find fields after that. IzvIfcKom reads a second XML
' file for one code on every call and caches nothing. IzvIzvestai and IzvMatic build a
' stored-procedure SqlCommand on the shared connection, pass it to a preview form with a report
' name and title, start the form, and show it when output is "E" or "G".
Option Strict Off
Option Explicit On
Public Class IzvIfc
    ''' <summary>
    ''' One field definition. Kod is stored lowercased, and GoIma tells whether the XML file
    ''' supplied an entry for that code.
    ''' </summary>
    Public Structure PolinjaReport
        Dim Kod As String
        Dim Tekst As String
        Dim Font As String
        Dim Drg1 As String
        Dim Drg2 As String
        Dim GoIma As Boolean
    End Structure

    ''' <summary>
    ''' Grows in steps of about ten slots while filling. After ZavrsiPolnenje it holds exactly the
    ''' indices 0..KolkuPolinja.
    ''' </summary>
    Private bPolinjas() As PolinjaReport ' efikasno od collection

    ''' <summary>
    ''' Maps each lowercase Kod to its index in bPolinjas. It is built only in ZavrsiPolnenje.
    ''' </summary>
    Private KoloniMap As Hashtable
    ''' <summary>
    ''' Index of the last filled slot; -1 means no fields. Every lookup returns False in that state,
    ''' so it never touches KoloniMap while that is Nothing.
    ''' </summary>
    Private KolkuPolinja As Integer = -1

    ''' <summary>
    ''' Resets all state and must be called before a new series of DodajPole calls.
    ''' </summary>
    Public Sub PocniPolnenje()
        KolkuPolinja = -1
        bPolinjas = Nothing
        KoloniMap = Nothing
    End Sub

    ''' <summary>
    ''' With no fields added it exits and leaves KoloniMap Nothing. The array is trimmed first
    ''' because unused slots have a Nothing Kod, which a Hashtable rejects as a key. The map must
    ''' exist before the XML pass, since that pass locates entries through NajdiPoleReportIndex.
    ''' </summary>
    Public Sub ZavrsiPolnenje()
        If KolkuPolinja < 0 Then Exit Sub
        ' Example: after three fields KolkuPolinja is 2, so the 11-slot array shrinks to indices
        ' 0..2.
        ReDim Preserve bPolinjas(KolkuPolinja)
        NapolniHashTable()
        NapolniOdXML()
    End Sub


    '=====================================================
    Public Sub DodajPole(ByVal NovKodOrig As String)

        ' Codes are lowercased here and in every lookup, so matching ignores case.
        Dim NovKod As String = NovKodOrig.ToLower()
        ' Only codes with these five prefixes are kept; any other code is dropped without notice.
        ' Example: "PP_Naziv" is stored as "pp_naziv", while "xx1" is ignored.
        If NovKod.StartsWith("ii") OrElse NovKod.StartsWith("pp") OrElse _
        NovKod.StartsWith("kk") OrElse NovKod.StartsWith("cr") OrElse _
        NovKod.StartsWith("dd") Then
        Else : Exit Sub
        End If

        ' The first add allocates indices 0..10.
        If KolkuPolinja < 0 Then ReDim bPolinjas(10)

        KolkuPolinja = KolkuPolinja + 1
        ' Example: on the twelfth add KolkuPolinja becomes 11, which exceeds 10, so the array
        ' grows to 0..21.
        If KolkuPolinja > UBound(bPolinjas) Then ReDim Preserve bPolinjas(KolkuPolinja + 10)
        ' Tekst, Font, Drg1 and Drg2 stay Nothing until the XML pass fills them.
        With bPolinjas(KolkuPolinja)
            .Kod = NovKod
            .GoIma = False
        End With

    End Sub

    ''' <summary>
    ''' Exposes the array itself. The setter does not rebuild KoloniMap or change KolkuPolinja.
    ''' </summary>
    Public Property PolinjaS() As PolinjaReport()
        Get
            Return bPolinjas
        End Get
        Set(ByVal Value As PolinjaReport())
            bPolinjas = Value
        End Set
    End Property

    ''' <summary>
    ''' PoleReport receives a copy of the structure, so changing it does not change the stored
    ''' entry. The result is True for any registered code, even when GoIma is False.
    ''' </summary>
    Public Function NajdiPoleReport(ByVal KodPole As String, ByRef PoleReport As PolinjaReport) As Boolean

        If KolkuPolinja < 0 Then Return False

        ' A Hashtable returns Nothing for a missing key, which signals an unknown code.
        Dim wKade = KoloniMap.Item(KodPole.ToLower())
        If wKade Is Nothing Then Return False
        PoleReport = bPolinjas(CInt(wKade))

        Return True
    End Function

    ''' <summary>
    ''' Returns the index instead of a copy, so a caller can write into bPolinjas in place, as
    ''' NapolniOdXML does.
    ''' </summary>
    Public Function NajdiPoleReportIndex(ByVal KodPole As String, ByRef wKade As Integer) As Boolean

        If KolkuPolinja < 0 Then Return False
        Dim wKade1 = KoloniMap.Item(KodPole.ToLower())
        If wKade1 Is Nothing Then Return False
        wKade = CInt(wKade1)

        Return True
    End Function

    ''' <summary>
    ''' Returns False both for an unknown code and for a code the XML did not supply. In the second
    ''' case PoleReport is still assigned.
    ''' </summary>
    Public Function NajdiPoleReportIma(ByVal KodPole As String, ByRef PoleReport As PolinjaReport) As Boolean
        If KolkuPolinja < 0 Then Return False
        Dim wKade = KoloniMap.Item(KodPole.ToLower())
        If wKade Is Nothing Then Return False

        PoleReport = bPolinjas(CInt(wKade))
        Return PoleReport.GoIma
    End Function

    ''' <summary>
    ''' Reads PatekaKonfig &amp; "IzvPar" &amp; language &amp; ".xml"; for example, JazikIzv "MK"
    ''' opens IzvParMK.xml. Element names and nesting are ignored. Any element whose Kod attribute
    ''' matches a registered code, regardless of case, sets GoIma and copies the attributes it has.
    ''' Absent attributes keep their earlier values, and a later element with the same code
    ''' overwrites the attributes it carries.
    ''' </summary>
    Private Sub NapolniOdXML()

        If KolkuPolinja < 0 Then Exit Sub

        Dim wKade As Integer
        Dim KodX As String
        Dim XmlRead As New System.Xml.XmlTextReader(PatekaKonfig & "IzvPar" & Zemi.JazikIzv & ".xml")
        ' Without a resolver, external resources such as DTDs are not fetched.
        XmlRead.XmlResolver = Nothing
        Try
        While XmlRead.Read()
            If XmlRead.NodeType = Xml.XmlNodeType.Element Then
                If XmlRead.HasAttributes Then
                    If XmlRead.MoveToAttribute("Kod") Then
                        KodX = XmlRead.Value
                        If NajdiPoleReportIndex(KodX, wKade) Then
                            With bPolinjas(wKade)
                                .GoIma = True
                                If XmlRead.MoveToAttribute("Tekst") Then
                                    .Tekst = XmlRead.Value
                                End If
                                If XmlRead.MoveToAttribute("Font") Then
                                    .Font = XmlRead.Value
                                End If

                                If XmlRead.MoveToAttribute("Drg1") Then
                                    .Drg1 = XmlRead.Value
                                End If
                                If XmlRead.MoveToAttribute("Drg2") Then
                                    .Drg2 = XmlRead.Value
                                End If
                            End With
                        End If
                    End If
                End If
                ' Returns the reader from the attribute it was positioned on to the element node.
                XmlRead.MoveToElement()
            End If
        End While
        Finally
            ' Closes the file even when parsing fails; the exception still reaches the caller of
            ' ZavrsiPolnenje.
            XmlRead.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the map from scratch from the current array.
    ''' </summary>
    Private Sub NapolniHashTable()

        KoloniMap = New Hashtable

        If bPolinjas Is Nothing Then Exit Sub

        For i As Integer = 0 To UBound(bPolinjas)
            ' If a code was added twice, the later index overwrites the earlier one. Lookups then
            ' find, and the XML pass fills, only the last copy.
            KoloniMap(bPolinjas(i).Kod) = i
        Next

    End Sub

End Class

''' <summary>
''' Opens and scans IzvKom &amp; language &amp; ".xml" on each call. For language "MK" it returns
''' False without reading the file and leaves PoleReport unchanged.
''' </summary>
Public Class IzvIfcKom

    Public Function NajdiPoleReportIma(ByVal BarajKodPole As String, ByRef PoleReport As IzvIfc.PolinjaReport) As Boolean

        If Zemi.JazikIzv = "MK" Then Return False

        Dim KodX As String
        Dim XmlRead As New System.Xml.XmlTextReader(PatekaKonfig & "IzvKom" & Zemi.JazikIzv & ".xml")
        XmlRead.XmlResolver = Nothing
        ' GoIma is cleared so that a search without a match returns False. Other fields keep
        ' whatever the caller passed in.
        PoleReport.GoIma = False
        Try
        While XmlRead.Read()
            If XmlRead.NodeType = Xml.XmlNodeType.Element Then
                If XmlRead.HasAttributes Then
                    If XmlRead.MoveToAttribute("Kod") Then
                        KodX = XmlRead.Value
                        ' Plain = comparison with no lowercasing, unlike the lookups in IzvIfc.
                        If KodX = BarajKodPole Then
                            PoleReport.GoIma = True
                            If XmlRead.MoveToAttribute("Tekst") Then
                                PoleReport.Tekst = XmlRead.Value
                            End If
                            If XmlRead.MoveToAttribute("Font") Then
                                PoleReport.Font = XmlRead.Value
                            End If
                            If XmlRead.MoveToAttribute("Drg1") Then
                                PoleReport.Drg1 = XmlRead.Value
                            End If
                            If XmlRead.MoveToAttribute("Drg2") Then
                                PoleReport.Drg2 = XmlRead.Value
                            End If
                            ' Stops at the first matching element, so later duplicates are never
                            ' read.
                            Exit While
                        End If
                    End If
                End If
                XmlRead.MoveToElement()
            End If
        End While
        Finally
            XmlRead.Close()
        End Try

        Return PoleReport.GoIma

    End Function

End Class

Public Class IzvIzvestai
    ''' <summary>
    ''' User-by-group overview. The procedure gets no parameters and the subtitles are empty; for
    ''' EkranPrinter values other than "E" or "G" the form is not shown.
    ''' </summary>
    Public Shared Sub PregGrKor(ByVal EkranPrinter As String)
        Dim MyCommand As New System.Data.SqlClient.SqlCommand
        Dim IzvForma As IzvPreglOpst

        Dim ImeRep As String = "crPrGKor"
        Dim ImeProc As String = "sp_KorVoGrupi"
        Dim Naslov As String = "PREGLED NA KORISNICI PO GRUPI"
        With MyCommand
            ' cn is the application's shared connection.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

        End With

        IzvForma = New IzvPreglOpst(ImeRep, ImeProc, Naslov, "", "", EkranPrinter)
        IzvForma.Text = Naslov
        'Izvestuvanje za Arhiva
        IzvForma.OutPutNa = EkranPrinter ' D

        IzvForma.PostTekRep(MyCommand)

        IzvForma.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvForma.Show()
        End If
    End Sub

    ''' <summary>
    ''' Register for a date range. Both dates pass through Konv.ObjVoDate and use the larger
    ''' timeout; the layout is landscape.
    ''' </summary>
    Public Shared Sub Delovodnik(ByVal EkranPrinter As String, ByVal DatumOd As Date, ByVal DatumDo As Date)
        Dim MyCommand As New System.Data.SqlClient.SqlCommand
        Dim IzvForma As IzvPreglIzvestai

        Dim ImeRep As String = "crDelovodnik"
        Dim ImeProc As String = "arh_Delovodnik"
        Dim Naslov As String = "D E L O V O D N I K"
        Dim Sif1 As String = ""
        Dim str As String = ""

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
        End With

        IzvForma = New IzvPreglIzvestai(ImeRep, ImeProc, Naslov, Sif1, str, EkranPrinter)
        IzvForma.Text = Naslov
        'Izvestuvanje za Arhiva
        IzvForma.OutPutNa = EkranPrinter ' D
        ' "L" selects landscape for this report.
        IzvForma.Orientacija = "L"

        IzvForma.PostTekRep(MyCommand)

        IzvForma.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvForma.Show()
        End If
    End Sub

    ''' <summary>
    ''' Book by document subtype. The title and the first subtitle come from the subtype record when
    ''' one is given and found. The second subtitle gathers one line per filter, each ending in
    ''' vbCrLf. Example: with Orged set and both client codes found, str2 reads "za org. ed:
    ''' &lt;name&gt;", "kom.od: &lt;name&gt;", "kom.do: &lt;name&gt;" on three lines.
    ''' </summary>
    Public Shared Sub KnigaPodVidDok(ByVal EkranPrinter As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
                ByVal Sif_PodVid As String, ByVal Orged As String, ByVal ImeOrged As String, ByVal KomintOd As String, _
                ByVal KomintDo As String, ByVal BrojOd As String, ByVal BrojDo As String)
        Dim MyCommand As New System.Data.SqlClient.SqlCommand
        Dim IzvForma As IzvPreglIzvestai
        Dim BazaPodVidDoc As BazaArhPodVidDok
        Dim Greska As Greski

        Dim ImeRep As String = "arhKnigaPodVidDok"
        Dim ImeProc As String = "arh_KnigaPodVidDok"
        Dim Naslov As String = "Kniga po podvidovi dokumenti"
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim BazaKomint As BazaKomint

        BazaPodVidDoc = New BazaArhPodVidDok
        If Sif_PodVid <> "" Then
            ' If the lookup fails, the default title stays and Greska is not inspected.
            If BazaPodVidDoc.Podigni(Sif_PodVid, PodigniOpcii.PostoiNepostoi, Greska) Then
                Naslov = BazaPodVidDoc.Naslov1
                str1 = BazaPodVidDoc.Naslov2
            End If
        End If
        If Orged <> "" Then str2 = str2 & "za org. ed: " & ImeOrged & vbCrLf

        If KomintOd <> "" Then
            BazaKomint = New BazaKomint
            If BazaKomint.Podigni(KomintOd, PodigniOpcii.PostoiNepostoi, Greska) Then
                ' Client codes that are not found add no line.
                str2 = str2 & "kom.od: " & BazaKomint.Ime_Komint & vbCrLf
            End If
        End If

        If KomintDo <> "" Then
            BazaKomint = New BazaKomint
            If BazaKomint.Podigni(KomintDo, PodigniOpcii.PostoiNepostoi, Greska) Then
                str2 = str2 & "kom.do: " & BazaKomint.Ime_Komint & vbCrLf
            End If
        End If

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
            ' Each empty filter string becomes DBNull, so the procedure receives NULL for it.
            ' Example: BrojOd "" is sent as NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_PodVid", IIf(Sif_PodVid = "", DBNull.Value, Sif_PodVid)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@OrgEd", IIf(Orged = "", DBNull.Value, Orged)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KomintOd = "", DBNull.Value, KomintOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KomintDo = "", DBNull.Value, KomintDo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Od", IIf(BrojOd = "", DBNull.Value, BrojOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Do", IIf(BrojDo = "", DBNull.Value, BrojDo)))
        End With

        IzvForma = New IzvPreglIzvestai(ImeRep, ImeProc, Naslov, str1, str2, EkranPrinter)
        IzvForma.Text = Naslov
        'Izvestuvanje za Arhiva
        IzvForma.OutPutNa = EkranPrinter ' D
        IzvForma.Orientacija = "L"

        IzvForma.PostTekRep(MyCommand)

        IzvForma.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvForma.Show()
        End If
    End Sub

    ''' <summary>
    ''' Book by document type. DatumOd and DatumDo always bound the period. DatOd and DatDo are text
    ''' and are passed as NULL when empty.
    ''' </summary>
    Public Shared Sub KnigaVidDok(ByVal EkranPrinter As String, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal Sif_VidDok As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim MyCommand As New System.Data.SqlClient.SqlCommand
        Dim IzvForma As IzvPreglIzvestai
        Dim BazaVidDoc As BazaArhVidDokum
        Dim Greska As Greski

        Dim ImeRep As String = "arhKnigaVidDok"
        Dim ImeProc As String = "arh_KnigaVidDok"
        Dim Naslov As String = "Kniga po vidovi dokumenti"
        Dim str1 As String = ""
        Dim str2 As String = ""

        BazaVidDoc = New BazaArhVidDokum
        If Sif_VidDok <> "" Then
            If BazaVidDoc.Podigni(Sif_VidDok, PodigniOpcii.PostoiNepostoi, Greska) Then
                ' When the type is found, its name replaces the default title.
                Naslov = BazaVidDoc.ImeVidDok

            End If
        End If


        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = ImeProc

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sif_VidDok", IIf(Sif_VidDok = "", DBNull.Value, Sif_VidDok)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatVazOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatVazDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))

        End With

        IzvForma = New IzvPreglIzvestai(ImeRep, ImeProc, Naslov, str1, str2, EkranPrinter)
        IzvForma.Text = Naslov
        'Izvestuvanje za Arhiva
        IzvForma.OutPutNa = EkranPrinter ' D
        IzvForma.Orientacija = "L"

        IzvForma.PostTekRep(MyCommand)

        IzvForma.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvForma.Show()
        End If
    End Sub

End Class

Public Class IzvMater
    Public Shared Sub SumPrTipDok(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal PoKojDatum As String, ByVal Oper As String, ByVal MatDok As DaNe, ByVal FinDok As DaNe)

    End Sub
End Class

Public Class IzvMatic
    Public Shared Sub PregledMatic(ByVal EkranPrinter As String, ByVal ImeTabela As String)
        PregledMatic(EkranPrinter, ImeTabela, "")
    End Sub
    ''' <summary>
    ''' The report name is "arhPr" plus the table. The title is chosen by report name, then replaced
    ''' by the Albanian or Serbian text for TekParam.Drzava "AL" or "SR". Example: ImeTabela
    ''' "Komint" with Drzava "SR" gives the title "PREGLED KLIJENTI" and the report "arhPrKomintSR".
    ''' Unlisted tables get "PREGLED NA " plus the upper-cased table name.
    ''' </summary>
    Public Shared Sub PregledMatic(ByVal EkranPrinter As String, ByVal ImeTabela As String, ByVal Uslov As String)
        Dim MyCommand As New System.Data.SqlClient.SqlCommand
        Dim IzvForma As IzvPreglOpst

        Dim ImeRep As String = "arhPr" & ImeTabela
        Dim ImeProc As String = "arh_Matic_Pregled"
        Dim Orientacija As String = "P"
        Dim Naslov As String
        If ImeRep = "arhPrOrgEd" Then
            Naslov = "PREGLED NA ORGANIZACIONI EDINICI"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Njesive Organizative"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED ORGANIZACIONIH JEDINICA"
            End If
        ElseIf ImeRep = "arhPrKomint" Then
            Naslov = "PREGLED NA KOMINTENTI"
            If TekParam.Drzava = "AL" Then
                Naslov = "Klientet Shqyrtim"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED KLIJENTI"
            End If
        ElseIf ImeRep = "arhPrRabotnik" Then
            Naslov = "PREGLED NA Rabotnici"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Punetoreve"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED RADNIKA"
            End If
        ElseIf ImeRep = "arhPrArhVidDokum" Then
            Naslov = "PREGLED NA VID DOKUMENTI"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Llojeve te Dokumenteve"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED TIPA DOKUMENATA"
            End If
        ElseIf ImeRep = "arhPrArhPodVidDok" Then
            Naslov = "PREGLED NA PODVIDOVI DOKUMENTI"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Nenllojeve te Dokumenteve"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED PODVRSTA DOKUMENATA"
            End If
        ElseIf ImeRep = "arhPrArhSostDok" Then
            Naslov = "PREGLED NA SOSTOJBA NA DOKUMENT"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Gjendjes se Dokumenteve"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREGLED STANJA DOKUMENT"
            End If
        ElseIf ImeRep = "arhPrArhDefPotpis" Then
            Naslov = "PREGLED NA DEFINICIJA NA POTPISI"
            If TekParam.Drzava = "AL" Then
                Naslov = "Rishikimi i Percaktimit te Nenshkrimeve"
            ElseIf TekParam.Drzava = "SR" Then
                Naslov = "PREISPITA DEFINICIJU POTPISA"
            End If
        ElseIf ImeRep = "arhPrKonfArhDokAvt" Then
            Naslov = "PREGLED KONFIGURACIJA NA DOKUMENTI ZA ARHIVIRAWE"
        Else : Naslov = "PREGLED NA " & UCase(ImeTabela)
        End If

        ' The country suffix is added only after the title choice, so the comparisons above see
        ' the unsuffixed name.
        If TekParam.Drzava = "AL" Then ImeRep = ImeRep & "AL"

        If TekParam.Drzava = "SR" Then ImeRep = ImeRep & "SR"

        ' This table always opens on screen and uses its own procedure. ImeTabela then becomes the
        ' procedure name and is both sent as @Tabela and passed to the form.
        If ImeTabela = "KonfArhDozvBr" Then
            EkranPrinter = "G"
            ImeProc = "arh_PodigniKonfArhDozvBr_Pregled"
            ImeTabela = "arh_PodigniKonfArhDozvBr_Pregled"

        End If

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            ' The procedure receives the table name as a parameter, not as part of the command
            ' text.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", SqlDbType.Char, 15)).Value = ImeTabela

            If Uslov <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Uslov", SqlDbType.Char, 15)).Value = Uslov
            End If

        End With

        ' Unlike the other reports, the second argument here is the table name rather than
        ' ImeProc.
        IzvForma = New IzvPreglOpst(ImeRep, ImeTabela, Naslov, "", "", EkranPrinter)
        IzvForma.Text = Naslov
        'Izvestuvanje za Arhiva
        IzvForma.OutPutNa = EkranPrinter
        IzvForma.Orientacija = Orientacija
        IzvForma.PostTekRep(MyCommand)

        IzvForma.Startuvaj()

        ' Only "E" and "G" show the form; for other output values Startuvaj alone handles the
        ' report.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvForma.Show()
        End If
    End Sub


End Class
