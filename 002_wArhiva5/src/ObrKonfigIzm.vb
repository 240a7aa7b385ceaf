Option Strict On
Option Explicit On 
Imports System.Data
Imports System.Data.SqlClient

Public Class ObrKonfigIzm
    Inherits ObrOpst

    ''' <summary>
    ''' Attached to this form in NacrtajEkran and also handed to txtAkcija when that box is
    ''' constructed.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtPole As New System.Windows.Forms.TextBox
    Private WithEvents cboDataType As New OpstComboBox(ComboBoxStyle.DropDown, False)
    Private WithEvents txtGolemina As New System.Windows.Forms.TextBox
    Private WithEvents txtVrednost As New System.Windows.Forms.TextBox
    Private WithEvents txtAkcija As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblPole As New System.Windows.Forms.Label
    Private lblDataType As New System.Windows.Forms.Label
    Private lblVrednost As New System.Windows.Forms.Label
    Private lblAkcija As New System.Windows.Forms.Label
    Private lblGolemina As New System.Windows.Forms.Label
    Public bPole As String
    ''' <summary>
    ''' bVredn is written by PodigniKonfig when txtPole is validated and again by
    ''' txtVrednost_Validating, so IzvrsiObrabotka sends whichever of the two ran last.
    ''' </summary>
    Public bVredn As String
    Public bTip As String
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "DODADI, IZMENI POLE VO KONFIG"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", Me.TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleMe("m-pole", 15, Me.lblPole, Me.txtPole)
        DodPoleMe("m-tip", 10, lblDataType, cboDataType)

        ' txtGolemina is laid out here, then DrugoLoad moves it 60 pixels right and hides it until
        ' cboDataType_Validating sees a type that needs a size.
        DodPoleMeDesnoTxt(1, 4, lblGolemina, txtGolemina)
        DodPoleMe("sto", 12, lblVrednost, txtVrednost)
        DodPoleMe("m-zapocni", 2, lblAkcija, txtAkcija)


        NovContainer(pnlDesen)

        DefContainer()


    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Top += 40
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        cboDataType.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        txtPole.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        txtVrednost.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)

        ' Six type names are offered, but the combo is built with DropDown style, so typed text
        ' also reaches bTip unchanged.
        cboDataType.Items.Add("char")
        cboDataType.Items.Add("varchar")
        cboDataType.Items.Add("int")
        cboDataType.Items.Add("smallint")
        cboDataType.Items.Add("decimal")
        cboDataType.Items.Add("smalldatetime")

        txtGolemina.Left = txtGolemina.Left + 60
        txtGolemina.Visible = False
        Me.ActiveControl = txtPole
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    ''' <summary>
    ''' Calls arh_Konfig with the field name from txtPole, the type from bTip rather than the combo,
    ''' the size, the value from bVredn and the action from txtAkcija. Any exception is caught here
    ''' and reported, so the caller always continues.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Dim cmd As New SqlCommand
        Try

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "arh_Konfig"
                .CommandTimeout = 180
                .Parameters.Clear()
                .Parameters.Add("@Pole", txtPole.Text)
                .Parameters.Add("@DataType", bTip)
                ' An empty size or value is sent as NULL instead of an empty string, so a type
                ' without a size, such as int, reaches the procedure with @Golemina NULL.
                If txtGolemina.Text = "" Then
                    .Parameters.Add("@Golemina", DBNull.Value)
                Else
                    .Parameters.Add("@Golemina", txtGolemina.Text)
                End If
                If bVredn = "" Then
                    .Parameters.Add("@Vrednost", DBNull.Value)
                Else
                    .Parameters.Add("@Vrednost", bVredn)
                End If
                .Parameters.Add("@Akcija", txtAkcija.Text)

                .ExecuteNonQuery()

            End With

            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch e As Exception
            ' On failure the message box turns red and the exception text is also shown in a
            ' dialog.
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(e.Message)

        End Try


    End Sub
    ''' <summary>
    ''' Resets type, size, value and action for the next entry, but keeps the txtPole text and puts
    ''' focus back there; bTip and bVredn are not cleared here.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtPole
        cboDataType.SelectedIndex = -1
        txtGolemina.Text = ""
        txtVrednost.Text = ""
        txtAkcija.Text = ""


    End Sub
    Protected Function PodigniKonfig() As String
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_KonfigPole"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Pole", IIf(txtPole.Text = "", DBNull.Value, txtPole.Text)))
            .Parameters.Add(New SqlParameter("@Vred", SqlDbType.VarChar))
            .Parameters("@Vred").Direction = ParameterDirection.Output
            ' Output is read with Size 50, so a longer stored value comes back cut to 50
            ' characters.
            .Parameters("@Vred").Size = 50
            .ExecuteNonQuery()

            bVredn = Konv.ObjVoStr(.Parameters("@Vred").Value)


        End With
        Return bVredn
    End Function

    Private Sub cboDataType_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboDataType.Validating
        ' Only char, varchar and decimal show the size box and move focus to it. Any other text
        ' clears and hides the size box, so the size is sent as NULL.
        If cboDataType.Text = "char" Or cboDataType.Text = "varchar" Or cboDataType.Text = "decimal" Then
            txtGolemina.Visible = True
            txtGolemina.Focus()
        Else
            txtGolemina.Text = ""
            txtGolemina.Visible = False
        End If
        bTip = cboDataType.Text
    End Sub

    ''' <summary>
    ''' Looks up the entered field. An empty result means a new field, so type entry is offered. A
    ''' found value is shown in txtVrednost, and the type and size boxes are cleared and hidden.
    ''' </summary>
    Private Sub txtPole_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPole.Validated

        Dim Vred As String = PodigniKonfig()
        txtVrednost.Text = Vred
        If Vred = "" Then
            ' Index 0 is "char", the first item added in DrugoLoad.
            cboDataType.SelectedIndex = 0
            If txtPole.Text <> "" Then
                cboDataType.Visible = True
            Else
                cboDataType.Visible = False
            End If
            txtGolemina.Text = ""
            If txtPole.Text <> "" Then
                cboDataType.Focus()
            End If
        Else
            txtGolemina.Text = ""
            cboDataType.SelectedIndex = -1
            cboDataType.Visible = False
            txtGolemina.Visible = False
        End If
        TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Counts characters that are not digits; a space already counts under that test. Any such
    ''' character wraps the value in single quotes, so "12" stays 12, while "1a" and "-5" become
    ''' '1a' and '-5'. An empty box gives "", which IzvrsiObrabotka sends as NULL.
    ''' </summary>
    Private Sub txtVrednost_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVrednost.Validating

        Dim x As Integer
        Dim y As Integer = 0
        For x = 0 To Len(txtVrednost.Text) - 1
            If Not Char.IsDigit(txtVrednost.Text.Chars(x)) Or txtVrednost.Text.Substring(x, 1) = " " Then
                y = y + 1
            End If
        Next
        If y > 0 Then
            bVredn = "'" & txtVrednost.Text & "'"
        Else
            bVredn = txtVrednost.Text
        End If

    End Sub
End Class
