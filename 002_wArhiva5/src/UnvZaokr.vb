Option Strict Off
Option Explicit On 
''' <summary>
''' Rounds decimal amounts either to 0–4 decimal places or to the nearest half unit, chosen by an
''' option number.
''' </summary>
Public Class UnvZaokr

    ''' <summary>
    ''' Option 5 rounds to halves, options 0 to 4 use Math.Round, whose default for Decimal rounds
    ''' midpoints to even (2.5 to 2), and any other option returns the amount unchanged.
    ''' </summary>
    Public Shared Function Zaokr(ByVal Iznos As Decimal, ByVal Opc123450 As Integer) As Decimal

        Select Case Opc123450
            Case 5
                Zaokr = Zaokr5(Iznos)
            Case 0 To 4
                Zaokr = Math.Round(Iznos, Opc123450)
            Case Else
                Zaokr = Iznos
        End Select
    End Function

    ''' <summary>
    ''' Fractions up to 0.255 drop, above 0.755 go up, otherwise become .5: 2.25 gives 2, 2.26 gives
    ''' 2.5, 2.76 gives 3. Negatives mirror the positive case, so -2.3 gives -2.5.
    ''' </summary>
    Public Shared Function Zaokr5(ByVal wNum As Decimal) As Decimal

        Dim dPrvendelen As Decimal

        If wNum < 0 Then
            Return -Zaokr5(-wNum)
        Else
            dPrvendelen = Int(wNum)
            If (wNum - dPrvendelen) <= 0.255 Then
                Return dPrvendelen
            ElseIf (wNum - dPrvendelen) > 0.755 Then
                Return dPrvendelen + 1D
            Else
                Return dPrvendelen + CDec(0.5)
            End If
        End If

    End Function

End Class
