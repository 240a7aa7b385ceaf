Imports System.Data.SqlClient

''' <summary>
''' Rezervna kopija na bazata: arh_BackupBaza ja zapisuva sekoja tabela na bazata ImeNaBazata
''' vo papkata na serverot (poleto PatekaBackup od konfiguracijata ili vnesena); zapisanite fajlovi
''' se vo TekstPoraki.
''' </summary>
Public Class ObrBackupBaza
    Inherits ObrOpst

    Private lblPateka As New Label
    Private txtPateka As New TextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    ''' <summary>
    ''' The title is the menu text stored under AktMoznost.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return ResNasi.ResMeniDaj.GetString(AktMoznost)
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-findok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NadoluTekMe(0.5)
        DodPoleMe("m-patekabackup", 50, lblPateka, txtPateka)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The path is filled from the PatekaBackup parameter and can be changed before running.
        txtPateka.Text = TekParam.ZemiStr("PatekaBackup")
        TekstPoraki.Height = 200
        Me.ActiveControl = txtPateka
    End Sub

    ''' <summary>
    ''' The procedure returns one row per written file, read from column Fajl. Each file is appended
    ''' on its own line, followed by the success text.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Redr As SqlDataReader = Nothing
        Try
            Dim SQL As New SqlCommand
            With SQL
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_BackupBaza"
                ' Allows the procedure 600 seconds instead of the default 30.
                .CommandTimeout = 600
                .Parameters.Add(New SqlParameter("@Baza", ImeNaBazata))
                .Parameters.Add(New SqlParameter("@Pateka", txtPateka.Text.Trim))
                Redr = .ExecuteReader
            End With
            TekstPoraki.Text = ""
            While Redr.Read
                TekstPoraki.AppendText(ObjVoStr(Redr.Item("Fajl")) & vbCrLf)
            End While
            TekstPoraki.AppendText(resTek.GetStrRob("uspesno"))
        Catch ex As Exception
            ' Any failure replaces the files already listed with the failure text and the
            ' exception message.
            TekstPoraki.Text = resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message
        Finally
            ' Closed in Finally, because an open reader keeps the shared connection cn from
            ' running other commands.
            If Redr IsNot Nothing Then Redr.Close()
        End Try
    End Sub

End Class
