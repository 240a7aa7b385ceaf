' Shows one field, prefilled from TekParam.DelovGod. Processing sends the field's trimmed text as
' @Delov_God to the stored procedure arh_PromeniDelovGod and reports completion in the message
' area according to the country code.
Imports System.Data.SqlClient

Public Class ObrPromDelovGod
    Inherits wArhiva5.ObrOpst

    Private GreskaProv As New ErrorProvider

    Private lblDelovGod As New Label
    Private WithEvents txtDelovGod As New StrTextBox(4, "", False, GreskaProv)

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
        DodPoleMe("m-delovgod", 6, lblDelovGod, txtDelovGod)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' ObjVoStr turns the current value into text, so the form opens showing what is already
        ' set.
        txtDelovGod.Text = ObjVoStr(TekParam.DelovGod)

        TekstPoraki.Height = 50
        Me.ActiveControl = txtDelovGod
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' Unlike the confirmation forms, no "D" check guards this run; whatever the field holds is
    ''' sent, even when empty.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Dim SQL As SqlCommand

        Try
            SQL = New SqlCommand
            With SQL
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_PromeniDelovGod"
                .Parameters.Clear()
                ' Trim drops surrounding spaces, so "  2024 " would be sent as "2024".
                .Parameters.Add(New SqlParameter("@Delov_God", txtDelovGod.Text.Trim))
                .ExecuteNonQuery()

                ' Only MK, SR and AL produce a completion text; other codes leave the message area
                ' as it was.
                If TekParam.Drzava = "MK" Then
                    TekstPoraki.Text = "Gotovo"
                ElseIf TekParam.Drzava = "SR" Then
                    TekstPoraki.Text = "Zavrseno"
                ElseIf TekParam.Drzava = "AL" Then
                    TekstPoraki.Text = "I Kryer"
                End If
            End With
        Catch ex As Exception
            ' Errors appear in a message box only, and the message area keeps its earlier text.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
