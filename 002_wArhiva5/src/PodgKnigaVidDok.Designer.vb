Partial Class PodgKnigaVidDok
    Inherits PodgOpst

    Private lblDatumOD As Label
    Private lblDatumDO As Label
    Private WithEvents txtDatumOd As DatumTextBox
    Private WithEvents txtDatumDO As DatumTextBox

    Private lblSif_VidDok As Label
    Private lblImeVidDok As Label

    Private WithEvents txtSif_VidDok As TugaSifra

    Private lblOd As Label
    Private lblDo As Label
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtDo As DatumTextBox

    Private chSite As OpstCheckBox
    Private lblch As Label

    '-------------------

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
