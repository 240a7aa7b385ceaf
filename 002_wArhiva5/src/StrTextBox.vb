''' <summary>
''' Text box that accepts either one code from a fixed list or free text. The constructor cuts the
''' list out of a single string of fixed-width slots. JasSumVoRed trims and checks the text and may
''' rewrite it; it runs from the Validating event and from VoRed.
''' </summary>
Public Class StrTextBox
    Inherits OpstTextBox
    Private iDolz As Integer
    Private sVred As String
    Private sKoiVred() As String
    Private bMozePrazen As Boolean
    Private tekGreska As ErrorProvider

    Public Sub New(ByVal Dolzina As Integer, ByVal Vrednosti As String, ByVal MozePrazen As Boolean, ByVal errProv As ErrorProvider)
        Dim i, j As Integer

        iDolz = Dolzina
        sVred = Vrednosti
        bMozePrazen = MozePrazen
        tekGreska = errProv

        Me.MaxLength = iDolz  'da ne moze da vnese pogolema dolzina od dozvolenata
        If sVred <> "" Then
            ' Slot 0 is an empty placeholder and the codes start at index 1, e.g. Dolzina 1 with
            ' Vrednosti 'DN' gives {'', 'D', 'N'}.
            ReDim sKoiVred(CInt(sVred.Length / iDolz))
            sKoiVred(0) = ""
            j = 0
            For i = 1 To sVred.Length Step iDolz
                j += 1
                sKoiVred(j) = Mid(sVred, i, iDolz).Trim  '200309
            Next
        End If
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim wJas As Boolean

        wJas = JasSumVoRed()
        ' The check always runs and may rewrite Text, but only an enabled, editable box keeps
        ' focus from leaving.
        If Me.Enabled AndAlso Not Me.ReadOnly Then
            If Not wJas Then
                e.Cancel = True
            End If
        End If
        MyBase.OnValidating(e)
    End Sub

    Public Overrides Function VoRed() As Boolean
        Return JasSumVoRed()
    End Function
    Private Function JasSumVoRed() As Boolean
        Text = Text.Trim
        Dim i As Integer
        If Not tekGreska Is Nothing Then
            tekGreska.SetError(Me, "")
        End If
        If sVred <> "" Then
            Text = Text.ToUpper
            ' Empty input takes the last code in the list as its default.
            If Text = "" Then
                Text = sKoiVred(UBound(sKoiVred))
                Return True
            Else
                For i = 1 To UBound(sKoiVred)
                    If Text = sKoiVred(i) Then '170304
                        Return True
                    End If
                Next
                ' For one-character codes, the digits 1 to 4 pick a code by position, e.g. '2'
                ' with 'DN' becomes 'N'. A digit past the end of the list is rejected.
                If iDolz = 1 Then
                    If Text = "1" Then
                        If UBound(sKoiVred) >= 1 Then
                            Text = sKoiVred(1)
                            Return True
                        End If
                    ElseIf Text = "2" Then
                        If UBound(sKoiVred) >= 2 Then
                            Text = sKoiVred(2)
                            Return True
                        End If
                    ElseIf Text = "3" Then
                        If UBound(sKoiVred) >= 3 Then
                            Text = sKoiVred(3)
                            Return True
                        End If
                    ElseIf Text = "4" Then
                        If UBound(sKoiVred) >= 4 Then
                            Text = sKoiVred(4)
                            Return True
                        End If
                    End If
                End If

                ' A rejected code sets no error text, unlike the empty free-text case.
                Return False
            End If
        Else
            ' Free text fails only when it is empty and emptiness is not allowed; the error text
            ' comes from the 'mora' resource.
            If Not bMozePrazen AndAlso Text = "" Then
                If Not tekGreska Is Nothing Then
                    tekGreska.SetError(Me, modPrv.resTek.GetString("mora"))
                End If
                Return False
            End If
            Return True
        End If
    End Function

End Class
