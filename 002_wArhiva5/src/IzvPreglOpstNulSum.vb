''' <summary>
''' Del od prozorecot za izvestai (IzvPreglOpst) sto go koristi SrvTxt.
''' </summary>
Partial Public Class IzvPreglOpst
    ''' <summary>Gi nulira site sumi.</summary>
    Public Shared Sub NulSum(ByVal Sumi As Decimal())
        For i As Integer = 0 To Sumi.Length - 1
            Sumi(i) = 0
        Next
    End Sub
End Class
