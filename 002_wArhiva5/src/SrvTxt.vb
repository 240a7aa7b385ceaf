' Writes DataSet tables to tab-separated text files. The StaviVoTxt overloads either run a
' SqlCommand into a new DataSet and pass it on, or write the first table row by row, with optional
' captions and a replaced decimal separator. BBilSkraten first runs GrupBBil twice over the same
' table, inserting subtotal rows for 3-character and then 1-character prefixes of kto_anal. It
' then prints every row, detail and subtotal alike, as a fixed set of balance columns. NarSkraten
' prints three columns per row. Each writer shows a message box on failure and closes the file
' only if it was created.
Option Strict On
Option Explicit On

Imports wArhiva5.Konv

Public Class SrvTxt
    ''' <summary>
    ''' Has the same shape as BBilSkraten and NarSkraten (data set, file name, option text, sum
    ''' column names), so either can be passed where this delegate is expected.
    ''' </summary>
    Public Delegate Sub SpecStaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal OpcParam As String, ByVal IdSumi() As String)
    Public Shared DefFolder As String = "c:\izvestai"

    ''' <summary>
    ''' Builds one subtotal row and inserts it at wIndex. xxxsum12 gets IdPodgrupa as the row's tag,
    ''' the group column gets the group prefix, and each column named in IdSumi gets the matching
    ''' TekSumaSub entry. Both ByRef counters then rise by one, so the caller's index steps over the
    ''' new row and its row count still reaches the table's end.
    ''' </summary>
    Private Shared Sub DodajSubTotal(ByVal wImeGrupa As String, ByVal wDolz As Integer, ByVal Tabela As DataTable, ByVal wBeseGrupa As String, _
                              ByVal IdSumi() As String, ByVal TekSumaSub() As Decimal, ByRef wIndex As Integer, ByRef wKolku As Integer, _
                              ByVal DaliPrazenRed As Boolean, ByVal IdPodgrupa As String)
        Dim i As Integer
        Dim am As Integer
        Dim TekRedicaSub As DataRow

        TekRedicaSub = Tabela.NewRow
        TekRedicaSub("xxxsum12") = IdPodgrupa
        PrikaziGrupa(wBeseGrupa, wImeGrupa, TekRedicaSub)
        If IdSumi Is Nothing Then
            am = -1
        Else
            am = UBound(IdSumi)
        End If
        For i = 0 To am
            Try
                ' A missing column, or a value the column cannot take, throws; the catch leaves
                ' that column unset and goes on to the next.
                TekRedicaSub(IdSumi(i)) = TekSumaSub(i)  '200309
            Catch ex As Exception
            End Try
        Next
        ' When wIndex equals the row count, InsertAt appends, which is how the final subtotal
        ' lands at the end.
        Tabela.Rows.InsertAt(TekRedicaSub, wIndex)
        Tabela.AcceptChanges()
        wKolku += 1
        wIndex += 1
        If DaliPrazenRed Then
        End If
    End Sub

    Private Shared Sub PrikaziGrupa(ByVal wBeseGrupa As String, ByVal wImeGrupa As String, ByVal TekRedica As DataRow)
        TekRedica(wImeGrupa) = wBeseGrupa
    End Sub

    ''' <summary>
    ''' True only when the trimmed group column starts with wBeseGrupa over wDolz characters. A
    ''' value shorter than wDolz never matches, so each such row closes the open group and opens its
    ''' own. VB compares a Nothing wBeseGrupa as an empty string, so the first row never matches it.
    ''' </summary>
    Private Shared Function IstaEGrupata(ByVal wBeseGrupa As String, ByVal wImeGrupa As String, ByVal wDolz As Integer, ByVal TekRedica As DataRow) As Boolean
        Dim wTekVred As String
        wTekVred = TekRedica(wImeGrupa).ToString.Trim
        If wTekVred.Length < wDolz Then
            Return False
        End If
        If wTekVred.Substring(0, wDolz) <> wBeseGrupa Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stores the new group key: the first wDolz characters of the trimmed value, or the whole
    ''' value when it is shorter, e.g. '12' with wDolz 3 stays '12'.
    ''' </summary>
    Private Shared Sub PamtiNovaGrupa(ByRef wNovaGrupa As String, ByVal wImeGrupa As String, ByVal wDolz As Integer, ByVal TekRedica As DataRow)
        Dim wTekVred As String
        wTekVred = TekRedica(wImeGrupa).ToString.Trim
        If wTekVred.Length < wDolz Then
            wNovaGrupa = wTekVred
        Else
            wNovaGrupa = wTekVred.Substring(0, wDolz)
        End If
    End Sub

    ''' <summary>
    ''' Groups consecutive rows by the first wDolz characters of kto_anal and inserts a subtotal
    ''' tagged IdPodgrupa after each group. Nothing is sorted here, so a prefix interrupted by other
    ''' rows gets two subtotals. Example, wDolz 3 with 1000, 1001, 1200: the rows become 1000, 1001,
    ''' subtotal 100, 1200, subtotal 120.
    ''' </summary>
    Private Shared Sub GrupBBil(ByVal Tabela As DataTable, ByVal wDolz As Integer, ByVal acIdSumi() As String, ByVal IdPodgrupa As String)
        Dim TekRedica As DataRow
        Dim i As Integer
        Dim am As Integer
        Dim TekSuma() As Decimal
        Dim TekZnCol As String
        Dim TekGrup As String
        Dim TekIznos As Decimal
        Dim iGolem As Integer


        ' With no sum columns, no rows are inserted.
        If acIdSumi Is Nothing OrElse UBound(acIdSumi) < 0 Then
        Else
            TekZnCol = "kto_anal"
            ' Nothing until the first detail row opens the first group.
            TekGrup = Nothing
            If acIdSumi Is Nothing Then
                am = -1
            Else
                am = UBound(acIdSumi)
            End If
            ReDim TekSuma(am)
            IzvPreglOpst.NulSum(TekSuma)
            ' iGolem is the live row count; DodajSubTotal raises it on every insert, so the While
            ' still reaches the last original row.
            iGolem = Tabela.Rows.Count
            i = 0
            While i <= iGolem - 1
                ' Rows tagged with a 'P' value, including subtotals from an earlier pass, are
                ' neither grouped nor summed, so the 1-character pass does not add in the
                ' 3-character subtotals.
                If Tabela.Rows(i)("xxxsum12").ToString.StartsWith("P") Then
                Else
                    If Not IstaEGrupata(TekGrup, TekZnCol, wDolz, Tabela.Rows(i)) Then
                        If TekGrup IsNot Nothing Then
                            ' Inserted at i, before the row that opened the new group. i comes
                            ' back one higher, so it again points at that row, which is then
                            ' summed into the fresh totals.
                            DodajSubTotal(TekZnCol, wDolz, Tabela, TekGrup, acIdSumi, TekSuma, _
                                          i, iGolem, True, IdPodgrupa)
                            IzvPreglOpst.NulSum(TekSuma)
                        End If
                        PamtiNovaGrupa(TekGrup, TekZnCol, wDolz, Tabela.Rows(i))
                    End If
                    TekRedica = Tabela.Rows(i)
                    For j As Integer = 0 To am
                        Try
                            ' A failed conversion or a missing column skips only that column for
                            ' this row.
                            TekIznos = ObjVoDec(TekRedica(acIdSumi(j)))
                            TekSuma(j) = TekSuma(j) + TekIznos
                        Catch exc As Exception
                        End Try
                    Next j
                End If
                i += 1
            End While
            ' Closes the last group; i equals the row count here, so the subtotal is appended.
            If TekGrup IsNot Nothing Then DodajSubTotal(TekZnCol, wDolz, Tabela, TekGrup, acIdSumi, TekSuma, _
                                 i, iGolem, True, IdPodgrupa)  '200309
        End If
    End Sub
    ''' <summary>
    ''' Adds subtotals to the caller's dsTek and leaves them there, then prints the table. The
    ''' 3-character pass must run first: the 1-character pass skips its 'P3' rows and puts each 'P1'
    ''' row after the last 'P3' row of its group.
    ''' </summary>
    Public Shared Sub BBilSkraten(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal wOpcParam As String, ByVal acIdSumi() As String)
        Dim wFil As IO.StreamWriter
        Dim i As Integer
        Dim TekZap, SozdadeP, SozdadeAnl, ImenaP As String
        Dim TekPodgrupa As String
        Dim PocSaldo, TekDol, TekPob, VkDol, VkPob, Saldo As Decimal
        Dim wTabela As DataTable
        Dim wRedici As Integer
        Dim zapis As Boolean = False

        GrupBBil(dsTek.Tables(0), 3, acIdSumi, "P3")
        GrupBBil(dsTek.Tables(0), 1, acIdSumi, "P1")
        Try
            wFil = IO.File.CreateText(ImeNaFile)
            ' Set only after CreateText succeeds, so the Close below never runs on a file that was
            ' not created.
            zapis = True
            wTabela = dsTek.Tables(0)
            wRedici = wTabela.Rows.Count

            TekZap = "Konto"
            TekZap &= vbTab & "Ime"
            TekZap &= vbTab & "Pocetna sostojba"
            TekZap &= vbTab & "Tek.promet dolzi"
            TekZap &= vbTab & "Tek.promet pobaruva"
            TekZap &= vbTab & "Vk.promet dolzi"
            TekZap &= vbTab & "Vk.promet pobaruva"
            TekZap &= vbTab & "Saldo"
            wFil.WriteLine(TekZap)
            wFil.WriteLine()
            For i = 0 To wRedici - 1
                ' The opening balance and the closing Saldo are debit minus credit, e.g. Vk_Dolzi
                ' 500 and Vk_Pobaruva 200 give 300.
                PocSaldo = ObjVoDec(wTabela.Rows(i)("Poc_Dolzi")) - ObjVoDec(wTabela.Rows(i)("Poc_Pobaruva"))
                TekDol = ObjVoDec(wTabela.Rows(i)("Tek_Dolzi"))
                TekPob = ObjVoDec(wTabela.Rows(i)("Tek_Pobaruva"))
                VkDol = ObjVoDec(wTabela.Rows(i)("Vk_Dolzi"))
                VkPob = ObjVoDec(wTabela.Rows(i)("Vk_Pobaruva"))
                Saldo = ObjVoDec(wTabela.Rows(i)("Vk_Dolzi")) - ObjVoDec(wTabela.Rows(i)("Vk_Pobaruva"))
                ' The unit code is padded to three digits ('7' becomes '007') and blanked on
                ' tagged rows, so their Konto holds only the prefix.
                SozdadeP = ObjVoStr(wTabela.Rows(i)("Sifra_Oe")).PadLeft(3, "0"c)

                TekPodgrupa = wTabela.Rows(i)("xxxsum12").ToString
                If TekPodgrupa.StartsWith("P") Then
                    SozdadeP = ""
                End If
                SozdadeAnl = ObjVoStr(wTabela.Rows(i)("Kto_Anal")).Trim
                ' Subtotals pad to their group width and detail rows to six, and PadRight never
                ' shortens. Example: detail '12' with unit '7' gives Konto '120000007', while a
                ' 'P3' row '120' stays '120'.
                If TekPodgrupa = "P" Then
                    SozdadeAnl = SozdadeAnl.PadRight(6, "0"c)
                ElseIf TekPodgrupa = "P3" Then
                    SozdadeAnl = SozdadeAnl.PadRight(3, "0"c)
                ElseIf TekPodgrupa = "P1" Then
                    SozdadeAnl = SozdadeAnl.PadRight(1, "0"c)
                Else
                    SozdadeAnl = SozdadeAnl.PadRight(6, "0"c)
                End If

                TekZap = SozdadeAnl & SozdadeP

                ImenaP = ObjVoStr(wTabela.Rows(i)("ImeAnal"))
                ' Tagged rows keep ImeAnal. A detail row shows ImeOrg only when its padded unit
                ' code converts to a number above zero; otherwise it shows no name.
                If TekPodgrupa = "P" Then
                ElseIf TekPodgrupa = "P3" Then
                ElseIf TekPodgrupa = "P1" Then
                ElseIf TxtVoInt(SozdadeP) > 0 Then
                    ImenaP = ObjVoStr(wTabela.Rows(i)("ImeOrg"))
                Else
                    ImenaP = ""
                End If
                TekZap &= vbTab & ImenaP
                TekZap &= vbTab & PocSaldo.ToString
                TekZap &= vbTab & TekDol.ToString
                TekZap &= vbTab & TekPob.ToString
                TekZap &= vbTab & VkDol.ToString
                TekZap &= vbTab & VkPob.ToString
                TekZap &= vbTab & Saldo.ToString
                wFil.WriteLine(TekZap)
            Next
        Catch
            MsgBox("Greska pri zapisuvanje vo " & ImeNaFile)
        End Try
        If zapis Then
            Try
                wFil.Close()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' SqlDataAdapter.Fill opens and closes a closed connection by itself. Query errors are not
    ''' caught here and reach the caller.
    ''' </summary>
    Public Shared Function StaviVoTxt(ByVal cmdOvde As SqlClient.SqlCommand, ByVal ImeNaFile As String, _
                                     ByVal SoNaslovi As DaNe, ByVal DecZnak As String) As Boolean
        Dim DA As New SqlClient.SqlDataAdapter
        Dim wDataSet As DataSet

        wDataSet = New DataSet
        DA.SelectCommand = cmdOvde
        DA.Fill(wDataSet)
        Return StaviVoTxt(wDataSet, ImeNaFile, SoNaslovi, DecZnak)
    End Function
    ''' <summary>
    ''' Writes every column of the first table, tab-separated, one line per row. After any exception
    ''' it returns False, and the lines written before the exception stay in the file.
    ''' </summary>
    Public Shared Function StaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal SoNaslovi As DaNe, ByVal DecZnak As String) As Boolean
        Dim wFil As IO.StreamWriter
        Dim i, j As Integer
        Dim wRezultanta As Object
        Dim wRez As String
        Dim TekZap As String
        Dim wTabela As DataTable
        Dim wRedici, wKoloni As Integer
        Dim zapis As Boolean = False
        Dim Uspeh As Boolean = True

        Try
            wFil = IO.File.CreateText(ImeNaFile)
            zapis = True
            wTabela = dsTek.Tables(0)
            wRedici = wTabela.Rows.Count
            wKoloni = wTabela.Columns.Count

            ' Column captions, not column names, form the header, and a blank line follows it.
            If SoNaslovi = DaNe.Da Then
                For j = 0 To wKoloni - 1
                    wRez = wTabela.Columns(j).Caption
                    If j = 0 Then
                        TekZap = wRez
                    Else
                        TekZap &= vbTab & wRez
                    End If
                    If j = wKoloni - 1 Then
                        wFil.WriteLine(TekZap)
                    End If
                Next
                wFil.WriteLine()
            End If

            For i = 0 To wRedici - 1
                For j = 0 To wKoloni - 1
                    wRezultanta = wTabela.Rows(i)(j)
                    If wRezultanta Is System.DBNull.Value Then
                        wRez = ""
                    Else
                        wRez = wRezultanta.ToString
                        ' Only Decimal values are reformatted, and only when DecZnak is given;
                        ' other types keep their ToString text.
                        If DecZnak <> "" Then
                            If wTabela.Rows(i)(j).GetType Is GetType(Decimal) Then
                                ' The suffix checks are case-sensitive. Three decimals go to every
                                ' Decimal column of a file ending 'ZALIHE.txt' and to column KOLIC
                                ' (in any case) of one ending 'FPRODAJA.txt'; everything else gets
                                ' two. Where Format yields a point, it is replaced, e.g. 1234.5
                                ' with ',' becomes '1234,50'.
                                If ImeNaFile.EndsWith("ZALIHE.txt") OrElse (ImeNaFile.EndsWith("FPRODAJA.txt") AndAlso wTabela.Columns(j).ColumnName.ToUpper = "KOLIC") Then
                                    wRez = Format(wRezultanta, "############0.000")
                                    wRez = Replace(wRez, ".", DecZnak)  '110111
                                Else
                                    wRez = Format(wRezultanta, "############0.00")
                                    wRez = Replace(wRez, ".", DecZnak)  '110111
                                End If
                            End If
                        End If
                    End If
                    ' Each line is built field by field and written when the last column is
                    ' reached.
                    If j = 0 Then
                        TekZap = wRez
                    Else
                        TekZap &= vbTab & wRez
                    End If
                    If j = wKoloni - 1 Then
                        wFil.WriteLine(TekZap)
                    End If
                Next
            Next
        Catch
            MsgBox("Greska pri zapisuvanje vo " & ImeNaFile)
            Uspeh = False
        End Try
        If zapis Then
            Try
                wFil.Close()
            Catch
            End Try
        End If


        ' A write error shows the message box and returns False.
        Return Uspeh
    End Function

    Public Shared Function StaviVoTxt(ByVal cmdOvde As SqlClient.SqlCommand, _
                                     ByVal ImeNaFile As String) As Boolean
        Dim DA As New SqlClient.SqlDataAdapter
        Dim wDataSet As DataSet

        wDataSet = New DataSet
        DA.SelectCommand = cmdOvde
        DA.Fill(wDataSet)
        Return StaviVoTxt(wDataSet, ImeNaFile)
    End Function
    ''' <summary>
    ''' Writes with headers and an empty DecZnak, so Decimal values keep plain ToString without
    ''' fixed decimals.
    ''' </summary>
    Public Shared Function StaviVoTxt(ByVal dsTek As DataSet, ByVal ImeNaFile As String) As Boolean
        Return StaviVoTxt(dsTek, ImeNaFile, DaNe.Da, "")
    End Function

    ''' <summary>
    ''' Writes Sifra_art, ImeArt and Kolic for each row under a header and a blank line. A failure
    ''' shows the message box and is not reported to the caller.
    ''' </summary>
    Public Shared Sub NarSkraten(ByVal dsTek As DataSet, ByVal ImeNaFile As String, ByVal wOpcParam As String, ByVal acIdSumi() As String)
        Dim wFil As IO.StreamWriter
        Dim i As Integer
        Dim Naracka As Decimal
        Dim SifraArt, TekZap As String
        Dim wTabela As DataTable
        Dim wRedici As Integer
        Dim zapis As Boolean = False

        Try
            wFil = IO.File.CreateText(ImeNaFile)
            zapis = True
            wTabela = dsTek.Tables(0)
            wRedici = wTabela.Rows.Count

            TekZap = "Sifra"
            TekZap &= vbTab & "Ime"
            TekZap &= vbTab & "Naracka"
            wFil.WriteLine(TekZap)
            wFil.WriteLine()
            For i = 0 To wRedici - 1
                Naracka = ObjVoDec(wTabela.Rows(i)("Kolic"))
                SifraArt = ObjVoStr(wTabela.Rows(i)("Sifra_art"))
                TekZap = ObjVoStr(wTabela.Rows(i)("ImeArt"))

                TekZap = SifraArt & vbTab & TekZap & vbTab & Naracka.ToString
                wFil.WriteLine(TekZap)
            Next
        Catch
            MsgBox("Greska pri zapisuvanje vo " & ImeNaFile)
        End Try
        If zapis Then
            Try
                wFil.Close()
            Catch
            End Try
        End If


    End Sub

End Class
