Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

''' <summary>
''' Turns a scanned barcode into an article code. ProvDaliMozeBar only decides whether a given name
''' allows the lookup. NajdiSifraOdBar does the work: it sends the trimmed barcode to the stored
''' procedure SP_ArtKod and reads the rows that come back. It keeps the last non-null article code
''' as its result. Along the way it copies up to 100 codes and names into local arrays.
''' </summary>
Public Class BarKod

    ''' <summary>
    ''' Only the exact, case-sensitive name "Katart" allows barcode lookup.
    ''' </summary>
    Public Shared Function ProvDaliMozeBar(ByVal KojSifr As String) As Boolean

        ' The starting True never survives, because both branches below assign Tmp.
        Dim Tmp As Boolean = True

        If KojSifr = "Katart" Then
            Tmp = True
        Else
            Tmp = False
        End If

        Return Tmp

    End Function

    Public Shared Function NajdiSifraOdBar(ByVal ZaBarKod As String) As String

        Dim MySQLRead As SqlDataReader = Nothing
        Dim MySQLComm As New SqlCommand
        Dim tmpSproc As String
        Dim NovaNiza() As String = Nothing
        Dim NovaNizaImeKomit() As String = Nothing
        Dim Broj As Int32
        Dim SifraVr As String = ""
        Dim TekIme As String
        Dim TekKod As String

        ' Blank or whitespace-only input returns "" without touching the database.
        TekKod = ZaBarKod.Trim

        If TekKod = "" Then
            Return SifraVr
        End If

        ' Starting at -1 lets the first counted row raise Broj to 0, the first array index.
        Broj = -1

        Try

            tmpSproc = "SP_ArtKod"

            With MySQLComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = tmpSproc
                .Connection = cn
                .Parameters.Clear()
                ' The trimmed barcode is what gets sent, so surrounding spaces never reach the
                ' procedure.
                .Parameters.Add(New SqlParameter("@Nom", TekKod))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' The procedure's return value comes back through this parameter and is tested
                ' below.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                MySQLRead = MySQLComm.ExecuteReader()

                If Convert.ToInt64(.Parameters("@Greska").Value) <> 0 Then

                        Else
                            Do While MySQLRead.Read

                                ' Rows with a null sifra_art are skipped and not counted.
                                If MySQLRead.Item("sifra_art") Is System.DBNull.Value Then Continue Do

                                ' Each row overwrites SifraVr, so the result is the last non-null
                                ' code returned, or "" when there is none.
                                SifraVr = Convert.ToString(MySQLRead.Item("sifra_art"))
                                ' A null imeart becomes an empty string here rather than failing.
                                TekIme = Convert.ToString(MySQLRead.Item("imeart"))

                                Broj += 1

                                ' Each counted row grows both arrays by one slot until index 99,
                                ' so they hold at most the first 100 rows. For example, a 150th
                                ' row gets Broj 149 and is not stored, but it still updates
                                ' SifraVr.
                                If Broj = 0 Then
                                    ReDim Preserve NovaNiza(Broj)
                                    ReDim Preserve NovaNizaImeKomit(Broj)
                                Else
                                    If Broj < 100 Then
                                        ReDim Preserve NovaNiza(Broj)
                                        ReDim Preserve NovaNizaImeKomit(Broj)
                                    End If
                                End If

                                If Broj < 100 Then
                                    NovaNiza(Broj) = SifraVr
                                    NovaNizaImeKomit(Broj) = TekIme
                                End If
                            Loop
                        End If

                        ' The reader is closed on the normal path; the Catch closes it only if it
                        ' is still open.
                        MySQLRead.Close()
                        If Broj > 0 Then
                        End If

                    End With


        Catch ex As Exception
            ' Any failure is swallowed. Whatever code was read before the failure is still
            ' returned.
            If MySQLRead IsNot Nothing AndAlso Not MySQLRead.IsClosed Then
                MySQLRead.Close()
            End If
        End Try

        Return SifraVr

    End Function


End Class
