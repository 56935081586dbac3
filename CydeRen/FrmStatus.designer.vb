Partial Class FrmStatus
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents mnuInfo As Microsoft.VisualBasic.Compatibility.VB6.MenuItemArray
	Public WithEvents _mnuInfo_0 As System.Windows.Forms.MenuItem
	Public MainMenu1 As System.Windows.Forms.MainMenu
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Public WithEvents mnuInfoItm As System.Windows.Forms.MenuItem
	Friend WithEvents gbx As System.Windows.Forms.GroupBox
	Public WithEvents chkSelection As System.Windows.Forms.CheckBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdStart As System.Windows.Forms.Button
	Public WithEvents lstActivity As System.Windows.Forms.ListBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmStatus))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.mnuInfo = New Microsoft.VisualBasic.Compatibility.VB6.MenuItemArray(Me.components)
		Me._mnuInfo_0 = New System.Windows.Forms.MenuItem
		Me.MainMenu1 = New System.Windows.Forms.MainMenu
		Me.mnuInfoItm = New System.Windows.Forms.MenuItem
		Me.gbx = New System.Windows.Forms.GroupBox
		Me.chkSelection = New System.Windows.Forms.CheckBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdStart = New System.Windows.Forms.Button
		Me.lstActivity = New System.Windows.Forms.ListBox
		CType(Me.mnuInfo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.gbx.SuspendLayout()
		Me.SuspendLayout()
		'
		'_mnuInfo_0
		'
		Me.mnuInfo.SetIndex(Me._mnuInfo_0, CType(0, Short))
		Me._mnuInfo_0.Index = 0
		Me._mnuInfo_0.Text = "&About"
		'
		'MainMenu1
		'
		Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInfoItm})
		'
		'mnuInfoItm
		'
		Me.mnuInfoItm.Index = 0
		Me.mnuInfoItm.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._mnuInfo_0})
		Me.mnuInfoItm.Text = "&Info"
		'
		'gbx
		'
		Me.gbx.Controls.Add(Me.chkSelection)
		Me.gbx.Controls.Add(Me.cmdCancel)
		Me.gbx.Controls.Add(Me.cmdOK)
		Me.gbx.Controls.Add(Me.cmdStart)
		Me.gbx.Controls.Add(Me.lstActivity)
		Me.gbx.Location = New System.Drawing.Point(5, 4)
		Me.gbx.Name = "gbx"
		Me.gbx.Size = New System.Drawing.Size(336, 300)
		Me.gbx.TabIndex = 0
		Me.gbx.TabStop = False
		'
		'chkSelection
		'
		Me.chkSelection.BackColor = System.Drawing.SystemColors.Control
		Me.chkSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkSelection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkSelection.Location = New System.Drawing.Point(52, 248)
		Me.chkSelection.Name = "chkSelection"
		Me.chkSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkSelection.Size = New System.Drawing.Size(225, 17)
		Me.chkSelection.TabIndex = 15
		Me.chkSelection.Text = "Revit selected objects only"
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(224, 272)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(60, 20)
		Me.cmdCancel.TabIndex = 14
		Me.cmdCancel.Text = "Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Enabled = False
		Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(136, 272)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(60, 20)
		Me.cmdOK.TabIndex = 13
		Me.cmdOK.Text = "OK"
		'
		'cmdStart
		'
		Me.cmdStart.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStart.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStart.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStart.Location = New System.Drawing.Point(48, 272)
		Me.cmdStart.Name = "cmdStart"
		Me.cmdStart.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStart.Size = New System.Drawing.Size(60, 20)
		Me.cmdStart.TabIndex = 12
		Me.cmdStart.Text = "Start"
		'
		'lstActivity
		'
		Me.lstActivity.BackColor = System.Drawing.SystemColors.Window
		Me.lstActivity.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstActivity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstActivity.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstActivity.Location = New System.Drawing.Point(12, 14)
		Me.lstActivity.Name = "lstActivity"
		Me.lstActivity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstActivity.Size = New System.Drawing.Size(313, 225)
		Me.lstActivity.TabIndex = 11
		'
		'FrmStatus
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(346, 307)
		Me.ControlBox = False
		Me.Controls.Add(Me.gbx)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(240, 263)
		Me.MaximizeBox = False
		Me.Menu = Me.MainMenu1
		Me.MinimizeBox = False
		Me.Name = "FrmStatus"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Exporting Data from Revit to ETABS"
		CType(Me.mnuInfo, System.ComponentModel.ISupportInitialize).EndInit()
		Me.gbx.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
