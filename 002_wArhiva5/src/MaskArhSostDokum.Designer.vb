Option Strict Off
Option Explicit On
Partial Class MaskArhSostDokum
    Inherits wArhiva5.MaskOpst

    Private GreskaProv As ErrorProvider

    Private WithEvents txtIme As wArhiva5.StrTextBox

    Private lblSifra As System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label

    Private grboxOsn As System.Windows.Forms.GroupBox

    Private WithEvents txtSifra As wArhiva5.Kluc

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
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
