Option Strict Off
Option Explicit On 
Public Class UnvStr

    ''' <summary>
    ''' Builds a copy of wPole without any character equal to wOdChar, comparing one character at a
    ''' time. A wOdChar longer than one character never matches, so nothing is removed, and a
    ''' Nothing wPole gives "".
    ''' </summary>
    Public Shared Function IscistiOdChar(ByVal wPole As String, ByVal wOdChar As String) As String

        IscistiOdChar = ""
        Dim i As Integer, brI As Integer
        Dim c As String

        If Not wPole Is Nothing Then
            brI = wPole.Length

            For i = 0 To brI - 1
                c = wPole.Substring(i, 1)
                If c <> wOdChar Then
                    IscistiOdChar += c
                End If
            Next
        End If

        Return IscistiOdChar
    End Function

    ''' <summary>
    ''' Pads on the left to PotrebnaDolz with PopolniSo, but cuts longer input from the right end:
    ''' "7", 3, "0"c gives "007", while "12345", 3 gives "123".
    ''' </summary>
    Public Shared Function LevoPopolni(ByVal OrigPole As String, ByVal PotrebnaDolz As Integer, ByVal PopolniSo As Char) As String
        Dim OrigDolz As Integer
        OrigDolz = OrigPole.Length

        If OrigDolz = PotrebnaDolz Then
            Return OrigPole
        ElseIf OrigDolz > PotrebnaDolz Then
            Return OrigPole.Substring(0, PotrebnaDolz)
        Else
            Return OrigPole.PadLeft(PotrebnaDolz, PopolniSo)
        End If
    End Function

    ''' <summary>
    ''' Pads on the right with PopolniSo, and cuts longer input to its first PotrebnaDolz
    ''' characters.
    ''' </summary>
    Public Shared Function DesnoPopolni(ByVal OrigPole As String, ByVal PotrebnaDolz As Integer, ByVal PopolniSo As Char) As String
        Dim OrigDolz As Integer
        OrigDolz = OrigPole.Length

        If OrigDolz = PotrebnaDolz Then
            Return OrigPole
        ElseIf OrigDolz > PotrebnaDolz Then
            Return OrigPole.Substring(0, PotrebnaDolz)
        Else
            Return OrigPole.PadRight(PotrebnaDolz, PopolniSo)
        End If
    End Function

    ''' <summary>
    ''' Joins day, month and year with slashes in that order, after passing each part through
    ''' SrediSifra with widths 2, 2 and 4.
    ''' </summary>
    Public Shared Function DatumVoStrDMY(ByVal Datum As Date) As String
        Dim del(4) As String
        del(0) = SrediSifra(Datum.Day.ToString, 2)
        del(1) = "/"
        del(2) = SrediSifra(Datum.Month.ToString, 2)
        del(3) = "/"
        del(4) = SrediSifra(Datum.Year.ToString, 4)
        Return String.Concat(del)
    End Function

End Class
