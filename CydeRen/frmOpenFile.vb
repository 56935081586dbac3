Option Strict Off
Option Explicit On
''' <summary>
''' Holds the dialog that ExportETABSDialog shows to pick the exchange file to read.
''' </summary>
Partial Friend Class frmOpenFile
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
End Class
