' Text box that captures scanner-style input. Once capture starts, letters and digits are
' collected in a buffer instead of being typed, and Enter replaces the box text with the buffer.
Option Strict On
Option Explicit On 
Public Class BarTextBox
    Inherits OpstTextBox

    ''' <summary>
    ''' True while a capture is running. It is started by Ctrl+B or by '#' in an empty box, and
    ''' ended by Enter or by validation.
    ''' </summary>
    Dim bPocnaBarKod As Boolean
    Dim pAkumBar As String

    Public Sub New()
        MyBase.New()
        bPocnaBarKod = False
    End Sub

    Public ReadOnly Property PocnaBarKod() As Boolean
        Get
            PocnaBarKod = bPocnaBarKod
        End Get
    End Property

    Private Sub BarTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.B AndAlso e.Control Then
            pAkumBar = ""
            bPocnaBarKod = True
            e.Handled = True
        End If
    End Sub

    Private Sub BarTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KarNiza As Char
        Dim TekTekst As String

        KarNiza = e.KeyChar

        ' A '#' starts capture only when the trimmed text is empty or just '#', and that '#' is
        ' swallowed. Otherwise '#' is handled like any other key.
        If KarNiza = "#" Then
            TekTekst = Me.Text.Trim
            If TekTekst = "" OrElse TekTekst = "#" Then
                pAkumBar = ""
                bPocnaBarKod = True
                e.Handled = True
                Return
            End If
        End If

        If Char.IsLetterOrDigit(KarNiza) Then
            ImaPromena = True
        End If
        If Not bPocnaBarKod Then Exit Sub

        If Char.IsLetterOrDigit(KarNiza) Then
            pAkumBar = pAkumBar & KarNiza
            e.Handled = True
            Exit Sub
        End If

        If KarNiza = ControlChars.Cr Then
            bPocnaBarKod = False
            e.Handled = True
            Me.Text = pAkumBar
            ImaPromena = True

            If Not Me.Text = "" Then
                ' Capture is already off, so this forwarded Enter is not swallowed again. Example:
                ' Ctrl+B, then A, 1, 2, then Enter sets the text to "A12" and sends one Enter
                ' onward. Nothing is forwarded when the buffer is empty.
                System.Windows.Forms.SendKeys.Send(ControlChars.Cr)
            End If


            Exit Sub
        End If




    End Sub

    Private Sub BarTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        bPocnaBarKod = False
    End Sub
End Class
