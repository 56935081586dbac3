Option Strict Off
Option Explicit On
''' <summary>
''' Info > About on the status dialog: the add-in's version and the Revit release it was built for.
''' </summary>
Partial Friend Class frmAbout
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		CenterForm(Me)
		lblVersion.Text = "Version : " & ProgramVersion
		lblRevit.Text = "Revit Release : " & RevitRelease & "  Build : " & RevitBuild
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		DoFormOK(Me)
	End Sub
End Class
