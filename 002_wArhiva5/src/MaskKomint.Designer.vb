Partial Public Class MaskKomint
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider

    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblAdresa As New Label
    Private lblMesto As New Label
    Private lblSmetka As New Label
    Private lblBanka As New Label
    Private lblDanocen As New Label
    Private lblPosta As New Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtAdresa As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtMesto As New StrTextBox(15, "", True, GreskaProv)
    Private WithEvents txtSmetka As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtSmetka2 As New StrTextBox(35, "", True, GreskaProv)
    Private WithEvents txtBanka As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtBanka2 As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtDanocen As New StrTextBox(13, "", True, GreskaProv)
    Private WithEvents txtPosta As New StrTextBox(6, "", True, GreskaProv)

    Private lblZemja As New Label
    Private WithEvents txtZemja As New StrTextBox(20, "", True, GreskaProv)
    Private lblMatBr As New Label
    Private WithEvents txtMatBr As New StrTextBox(13, "", True, GreskaProv)
    Private lblTelefon As New Label
    Private WithEvents txtTelefon As New StrTextBox(20, "", True, GreskaProv)
    Private lblFaks As New Label
    Private WithEvents txtFaks As New StrTextBox(20, "", True, GreskaProv)
    Private lblWebStrana As New Label
    Private WithEvents txtWebStrana As New StrTextBox(30, "", True, GreskaProv)
    Private grboxOsn As New GroupBox
    Private txtImeBan As New OpstTextBox
    Private WithEvents txtSifBan As New TugaSifra("Banki", 6, txtImeBan, Nothing)
    Private txtZSmetka As New OpstTextBox
    Private WithEvents lstBanki As NasLstEd
    Private WithEvents txtImeKor As New StrTextBox(30, "", True, GreskaProv)
    Private lblSmetka2 As New Label
    Private lblBanka2 As New Label
    Private WithEvents txtSifra As Kluc

    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    Private WithEvents MojTabBanki As New OpstEdenTabPage("NC")


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKomint
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKomint"

    End Sub

#End Region

End Class
