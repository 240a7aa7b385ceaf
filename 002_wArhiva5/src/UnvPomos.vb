''' <summary>Pomos za nizi.</summary>
Public Class UnvPole
    Public Shared Sub DodajElementBaza(ByRef Pole As String(), ByVal Element As String)
        If Pole Is Nothing Then ReDim Pole(-1)
        ReDim Preserve Pole(UBound(Pole) + 1)
        Pole(UBound(Pole)) = Element
    End Sub

    ''' <summary>Gi pomestuva elementite od Od nadolu za Kolku mesta (nizata e vekje zgolemena).</summary>
    Public Shared Sub ShiftNadolu(ByVal Pole As String(), ByVal Od As Integer, ByVal Kolku As Integer)
        For i As Integer = UBound(Pole) To Od + Kolku Step -1
            Pole(i) = Pole(i - Kolku)
        Next
    End Sub
End Class

''' <summary>Opsti funkcii.</summary>
Public Class UnvFunkcii
    ''' <summary>Obicen tekst kako RTF dokument (unicode znacite kako \uN?).</summary>
    Public Shared Function KreirajRTF(ByVal Tekst As String) As String
        Dim sb As New System.Text.StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 ")
        For Each z As Char In If(Tekst, "")
            Select Case z
                Case "\"c, "{"c, "}"c : sb.Append("\" & z)
                Case ControlChars.Lf : sb.Append("\par ")
                Case ControlChars.Cr
                Case Else
                    If AscW(z) > 127 Then sb.Append("\u" & AscW(z).ToString() & "?") Else sb.Append(z)
            End Select
        Next
        Return sb.Append("}").ToString()
    End Function

    Public Shared Function DaliIstaGodina(ByVal DatumOd As Date, ByVal DatumDo As Date) As Boolean
        Return DatumOd.Year = DatumDo.Year
    End Function

    ''' <summary>Gi brise datotekite (i podpapkite, ako e barano) vo papkata; False pri greska.</summary>
    Public Shared Function IzbrisiSeOdTempFolder(ByVal DirPat As String, ByVal UkluciPodFolderi As Boolean) As Boolean
        Try
            If Not IO.Directory.Exists(DirPat) Then Return True
            For Each f As String In IO.Directory.GetFiles(DirPat)
                IO.File.Delete(f)
            Next
            If UkluciPodFolderi Then
                For Each d As String In IO.Directory.GetDirectories(DirPat)
                    IO.Directory.Delete(d, True)
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

''' <summary>Za "Imports wArhiva5.Funkcii": KreirajRTF bez kvalifikacija.</summary>
Public Class Funkcii
    Public Shared Function KreirajRTF(ByVal Tekst As String) As String
        Return UnvFunkcii.KreirajRTF(Tekst)
    End Function
End Class

Public Class UnvFormat
    ''' <summary>Oznaka na dokument: org. edinica, vid i broj ("1-20/345").</summary>
    Public Shared Function OeDokBroj(ByVal SifraOe As String, ByVal SifraDok As String, ByVal BrojDok As String) As String
        Return SifraOe & "-" & SifraDok & "/" & BrojDok
    End Function
End Class

Public Class DatVre
    Public Shared Function PrvDatumGod(ByVal Datum As Date) As Date
        Return New Date(Datum.Year, 1, 1)
    End Function
End Class
