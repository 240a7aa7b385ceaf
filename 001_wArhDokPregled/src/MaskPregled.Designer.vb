Partial Class MaskPregled
       Inherits System.Windows.Forms.Form

	'Clean up any resources being used.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If (disposing) Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code"
	'
	' Required method for Designer support - do not modify
	' the contents of this method with the code editor.
	'
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(776, 325)
		Me.Name = "MaskPregled"
	End Sub
#End Region

End Class
