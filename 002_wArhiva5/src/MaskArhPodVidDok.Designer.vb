Option Strict Off
Option Explicit On
Partial Class MaskArhPodVidDok
    Inherits wArhiva5.MaskOpst

    Private GreskaProv As ErrorProvider

    Private lblSifra As System.Windows.Forms.Label
    Private lblImePodVid As System.Windows.Forms.Label

    Private WithEvents txtImePodVid As wArhiva5.StrTextBox
    Private WithEvents txtSifra As wArhiva5.Kluc
    Private lblTrajnost As System.Windows.Forms.Label
    Private lblDodTrajnost As System.Windows.Forms.Label
    Private WithEvents txtTrajnost As wArhiva5.NumTextBox
    Private lblDodImeArhVid As System.Windows.Forms.Label
    Private lblSif_ArhVidDok As System.Windows.Forms.Label
    Private WithEvents txtSif_ArhVidDok As wArhiva5.TugaSifra
    Private lblPecPodBroevi As System.Windows.Forms.Label
    Private lblDodPecPodBroevi As System.Windows.Forms.Label
    Private WithEvents txtPecPodBroevi As wArhiva5.StrTextBox

    Private lblNaslov1 As System.Windows.Forms.Label
    Private lblNaslov2 As System.Windows.Forms.Label
    Private lblNaslov3 As System.Windows.Forms.Label
    Private WithEvents txtNaslov1 As wArhiva5.OpstTextBox
    Private WithEvents txtNaslov2 As wArhiva5.OpstTextBox
    Private WithEvents txtNaslov3 As wArhiva5.OpstTextBox
    Private grboxOsn As System.Windows.Forms.GroupBox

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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(700, 365)
        Me.Name = "MaskArhPodVid"

    End Sub

#End Region

End Class
