Imports System.Data.SqlClient

''' <summary>
''' Connection to the archive database through the SQL Server stand-in that 002_wArhiva5/db/start.sh
''' starts on this machine. ARHIVA_TDS_PORT moves it off the default port 1433.
''' </summary>
Public Module TestBaza
    Public Function KonString(Optional ByVal Korisnik As String = "arhiva", Optional ByVal Lozinka As String = "arhiva") As String
        Dim Port As String = Environment.GetEnvironmentVariable("ARHIVA_TDS_PORT")
        If String.IsNullOrEmpty(Port) Then Port = "1433"
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=arhiva;User ID=" & Korisnik & ";Password=" & Lozinka & ";Pooling=false"
    End Function

    Public Function Otvori(Optional ByVal Korisnik As String = "arhiva", Optional ByVal Lozinka As String = "arhiva") As SqlConnection
        Dim cnTest As New SqlConnection(KonString(Korisnik, Lozinka))
        cnTest.Open()
        Return cnTest
    End Function
End Module
