' Supplies report titles for table codes and timeout lengths derived from one base setting.
' KodVoImeTabela maps a code to an upper-case heading. The TekOpc functions scale
' TekParam.DefTimeOutIzv, and the import lets this file call them without the class name.
Imports wArhiva5.TekOpc

Module Tabeli
    ''' <summary>
    ''' Codes match exactly and case-sensitively. An unknown code falls into the empty Else, and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function KodVoImeTabela(ByVal kod As String) As String
        If kod = "OrgEd" Then
            Return "PREGLED NA ORGANIZACIONI EDINICI"
        ElseIf kod = "Komint" Then
            Return "PREGLED NA KOMINTENTI"
        ElseIf kod = "PodGod" Then  '180310
            Return "PREGLED NA GODI[NI PARAMETRI"
        ElseIf kod = "Firmi" Then  '180310
            Return "PREGLED NA FIRMI"
        ElseIf kod = "PodMes" Then  '180310
            Return "PREGLED NA MESE^NI PARAMETRI"
        ElseIf kod = "Primateli" Then
            Return "PREGLED NA PRIMATELI"
        ElseIf kod = "Banki" Then
            Return "PREGLED NA BANKI"
        ElseIf kod = "Opstini" Then
            Return "PREGLED NA OP[TINI"
        ElseIf kod = "Programi" Then
            Return "PREGLED NA PROGRAMI"
        ElseIf kod = "NacinPresmZ" Then
            Return "PREGLED NA NA^INI NA PRESMETKA"
        ElseIf kod = "Zadrski" Then
            Return "PREGLED NA ZADR[KI"
        ElseIf kod = "Zarab" Then
            Return "PREGLED NA ZARABOTKI"

        ElseIf kod = "StrSprema" Then
            Return "PREGLED NA STRU^NA SPREMA"
        ElseIf kod = "RabMesta" Then
            Return "PREGLED NA RABOTNI MESTA"
        ElseIf kod = "Obrazovanie" Then
            Return "PREGLED NA OBRAZOVANIE"
        ElseIf kod = "StsRabMesto" Then
            Return "PREGLED NA STATUS NA RABOTNO MESTO"
        ElseIf kod = "TipResenijaVrab" Then
            Return "PREGLED NA TIPOVI RE[ENIJA"
        ElseIf kod = "ZdravPreglVrab" Then
            Return "PREGLED NA ZDRAVSTVENI PREGLEDI"
        ElseIf kod = "ObukiVrab" Then
            Return "PREGLED NA OBUKI NA VRABOTENI"
        ElseIf kod = "ResenijaVrab" Then
            Return "PREGLED NA RE[ENIJA ZA VRABOTENI"
        Else
        End If
    End Function
End Module

''' <summary>
''' Each function reads the same base on every call and multiplies it by 1, 5, 15 or 30, so a base
''' of 60 gives 60, 300, 900 and 1800.
''' </summary>
Public Class TekOpc
    Public Shared Function TimeOutStd() As Integer
        Return TekParam.DefTimeOutIzv
    End Function

    Public Shared Function TimeOutGolem() As Integer
        Return TekParam.DefTimeOutIzv * 5              'TimeOutStd * 5
    End Function

    Public Shared Function TimeOutOgromen() As Integer
        Return TekParam.DefTimeOutIzv * 30            'TimeOutStd * 30
    End Function

    Public Shared Function TimeOutPogolem() As Integer
        Return TekParam.DefTimeOutIzv * 15            'TimeOutStd * 15
    End Function
End Class
