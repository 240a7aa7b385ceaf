Partial Class PodgKnigaPodVid
    Inherits PodgOpst

    Private lblDatumOD As Label
    Private lblDatumDO As Label
    Private lblBrojOd As Label
    Private lblBrojDo As Label
    Private WithEvents txtDatumOd As DatumTextBox
    Private WithEvents txtDatumDO As DatumTextBox

    Private lblSifra_Oe As Label
    Private lblIme_Oe As Label
    Private WithEvents lstSifra_Oe As OpstChkListBox
    Private grboxOe As System.Windows.Forms.GroupBox

    Private lblSif_PodVidDok As Label
    Private lblImePodVidDok As Label

    Private WithEvents txtSif_PodVidDok As TugaSifra

    Private lblKomintOd As Label
    Private lblImeKomintOd As Label
    Private WithEvents txtKomintOd As TugaSifra

    Private lblKomintDo As Label
    Private lblImeKomintDo As Label
    Private WithEvents txtKomintDo As TugaSifra

    Private WithEvents txtBrojOd As NumTextBox
    Private WithEvents txtBrojDo As NumTextBox
    '---------------------------------------------

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFirmi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFirmi"

    End Sub

#End Region

End Class
