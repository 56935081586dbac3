Option Strict Off
Option Explicit On
Partial Friend Class frmAbout
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lblVersion = New System.Windows.Forms.Label
		Me.lblRevit = New System.Windows.Forms.Label
		Me.cmdOK = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'lblVersion
		'
		Me.lblVersion.Location = New System.Drawing.Point(16, 16)
		Me.lblVersion.Name = "lblVersion"
		Me.lblVersion.Size = New System.Drawing.Size(264, 16)
		Me.lblVersion.TabIndex = 0
		'
		'lblRevit
		'
		Me.lblRevit.Location = New System.Drawing.Point(16, 40)
		Me.lblRevit.Name = "lblRevit"
		Me.lblRevit.Size = New System.Drawing.Size(264, 16)
		Me.lblRevit.TabIndex = 1
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(112, 72)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(72, 24)
		Me.cmdOK.TabIndex = 2
		Me.cmdOK.Text = "OK"
		'
		'frmAbout
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(296, 108)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblRevit)
		Me.Controls.Add(Me.lblVersion)
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmAbout"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "About"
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
	Friend WithEvents lblVersion As System.Windows.Forms.Label
	Friend WithEvents lblRevit As System.Windows.Forms.Label
	Friend WithEvents cmdOK As System.Windows.Forms.Button
#End Region
End Class
