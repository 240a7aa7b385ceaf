' Shows a one-field confirmation form; when processing runs with the field reading "D", it calls
' the stored procedure sp_tlk_Truncate_Log with @Baza set to ImeNaBazata and reports completion
' according to the country code.
Imports System.Data.SqlClient

Public Class ObrTruncateLog
    Inherits wArhiva5.ObrOpst

    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Holds the field's text, copied at the start of each processing run.
    ''' </summary>
    Private bZapocni As String

    Private lblZapocni As New Label
    Private WithEvents txtZapocni As New StrTextBox(1, "ND", False, GreskaProv)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleMe("m-zapocni", 2, lblZapocni, txtZapocni)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 50
        Me.ActiveControl = txtZapocni
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        bZapocni = txtZapocni.Text
        ' Only exactly "D" continues; empty or any other text returns before any command is built.
        If Not bZapocni = "D" Then
            Exit Sub
        End If

        Try
            Dim SQL As New SqlCommand
            With SQL
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_tlk_Truncate_Log"
                .Parameters.Clear()
                ' The procedure gets the current database name as its only parameter.
                .Parameters.Add("@Baza", ImeNaBazata)
                .ExecuteNonQuery()

                ' MK, SR and AL each get their own completion text; any other code leaves the
                ' message area unchanged.
                If TekParam.Drzava = "MK" Then
                    TekstPoraki.Text = "Gotovo"
                ElseIf TekParam.Drzava = "SR" Then
                    TekstPoraki.Text = "Zavrseno"
                ElseIf TekParam.Drzava = "AL" Then
                    TekstPoraki.Text = "I Kryer"
                End If
            End With
        Catch ex As Exception
            ' A failed call is reported only through a message box.
            MessageBox.Show(ex.Message)
        End Try
       
    End Sub

End Class
