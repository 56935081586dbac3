Option Strict Off
Option Explicit On
Partial Friend Class frmOpenFile
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.ofdFile = New System.Windows.Forms.OpenFileDialog
		Me.SuspendLayout()
		'
		'frmOpenFile
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.Name = "frmOpenFile"
		Me.ShowInTaskbar = False
		Me.Text = "Open EXR File"
		Me.ResumeLayout(False)

	End Sub
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Friend WithEvents ofdFile As System.Windows.Forms.OpenFileDialog
#End Region
End Class
