Option Strict Off
Option Explicit On
Partial Friend Class frmOptions
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmOptions))
		Me.gbx = New System.Windows.Forms.GroupBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.gbxEtabs = New System.Windows.Forms.GroupBox
		Me.rbt1 = New System.Windows.Forms.RadioButton
		Me.rbt0 = New System.Windows.Forms.RadioButton
		Me.gbxObjects = New System.Windows.Forms.GroupBox
		Me.chkLoadCombos = New System.Windows.Forms.CheckBox
		Me.chkAreaLoads = New System.Windows.Forms.CheckBox
		Me.chkLineLoads = New System.Windows.Forms.CheckBox
		Me.ChkPointLoads = New System.Windows.Forms.CheckBox
		Me.ChkFootings = New System.Windows.Forms.CheckBox
		Me.ChkFloorSlabs = New System.Windows.Forms.CheckBox
		Me.ChkWalls = New System.Windows.Forms.CheckBox
		Me.ChkFrames = New System.Windows.Forms.CheckBox
		Me.chkGrids = New System.Windows.Forms.CheckBox
		Me.gbxSoftware = New System.Windows.Forms.GroupBox
		Me.rbtSoftware2 = New System.Windows.Forms.RadioButton
		Me.rbtSoftware1 = New System.Windows.Forms.RadioButton
		Me.rbtSoftware0 = New System.Windows.Forms.RadioButton
		Me.sfdFile = New System.Windows.Forms.SaveFileDialog
		Me.gbx.SuspendLayout()
		Me.gbxEtabs.SuspendLayout()
		Me.gbxObjects.SuspendLayout()
		Me.gbxSoftware.SuspendLayout()
		Me.SuspendLayout()
		'
		'gbx
		'
		Me.gbx.Controls.Add(Me.cmdCancel)
		Me.gbx.Controls.Add(Me.cmdOK)
		Me.gbx.Controls.Add(Me.gbxEtabs)
		Me.gbx.Controls.Add(Me.gbxObjects)
		Me.gbx.Controls.Add(Me.gbxSoftware)
		Me.gbx.Location = New System.Drawing.Point(8, 0)
		Me.gbx.Name = "gbx"
		Me.gbx.Size = New System.Drawing.Size(376, 352)
		Me.gbx.TabIndex = 1
		Me.gbx.TabStop = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(202, 320)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(60, 20)
		Me.cmdCancel.TabIndex = 20
		Me.cmdCancel.Text = "Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(114, 320)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(60, 20)
		Me.cmdOK.TabIndex = 19
		Me.cmdOK.Text = "OK"
		'
		'gbxEtabs
		'
		Me.gbxEtabs.Controls.Add(Me.rbt1)
		Me.gbxEtabs.Controls.Add(Me.rbt0)
		Me.gbxEtabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbxEtabs.Location = New System.Drawing.Point(8, 240)
		Me.gbxEtabs.Name = "gbxEtabs"
		Me.gbxEtabs.Size = New System.Drawing.Size(360, 72)
		Me.gbxEtabs.TabIndex = 2
		Me.gbxEtabs.TabStop = False
		Me.gbxEtabs.Text = "Select Import Mode"
		'
		'rbt1
		'
		Me.rbt1.Checked = True
		Me.rbt1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rbt1.Location = New System.Drawing.Point(16, 48)
		Me.rbt1.Name = "rbt1"
		Me.rbt1.Size = New System.Drawing.Size(248, 16)
		Me.rbt1.TabIndex = 5
		Me.rbt1.TabStop = True
		Me.rbt1.Text = "Write ETABS REVIT Interchange File (EXR)"
		'
		'rbt0
		'
		Me.rbt0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rbt0.Location = New System.Drawing.Point(16, 24)
		Me.rbt0.Name = "rbt0"
		Me.rbt0.Size = New System.Drawing.Size(184, 16)
		Me.rbt0.TabIndex = 4
		Me.rbt0.Text = "Start ETABS"
		'
		'gbxObjects
		'
		Me.gbxObjects.Controls.Add(Me.chkLoadCombos)
		Me.gbxObjects.Controls.Add(Me.chkAreaLoads)
		Me.gbxObjects.Controls.Add(Me.chkLineLoads)
		Me.gbxObjects.Controls.Add(Me.ChkPointLoads)
		Me.gbxObjects.Controls.Add(Me.ChkFootings)
		Me.gbxObjects.Controls.Add(Me.ChkFloorSlabs)
		Me.gbxObjects.Controls.Add(Me.ChkWalls)
		Me.gbxObjects.Controls.Add(Me.ChkFrames)
		Me.gbxObjects.Controls.Add(Me.chkGrids)
		Me.gbxObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbxObjects.Location = New System.Drawing.Point(8, 88)
		Me.gbxObjects.Name = "gbxObjects"
		Me.gbxObjects.Size = New System.Drawing.Size(360, 144)
		Me.gbxObjects.TabIndex = 1
		Me.gbxObjects.TabStop = False
		Me.gbxObjects.Text = "Select Objects to Import"
		'
		'chkLoadCombos
		'
		Me.chkLoadCombos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkLoadCombos.Location = New System.Drawing.Point(200, 88)
		Me.chkLoadCombos.Name = "chkLoadCombos"
		Me.chkLoadCombos.Size = New System.Drawing.Size(150, 16)
		Me.chkLoadCombos.TabIndex = 19
		Me.chkLoadCombos.Text = "Import Load Combos"
		'
		'chkAreaLoads
		'
		Me.chkAreaLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkAreaLoads.Location = New System.Drawing.Point(200, 64)
		Me.chkAreaLoads.Name = "chkAreaLoads"
		Me.chkAreaLoads.Size = New System.Drawing.Size(150, 16)
		Me.chkAreaLoads.TabIndex = 18
		Me.chkAreaLoads.Text = "Import Area Loads"
		'
		'chkLineLoads
		'
		Me.chkLineLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkLineLoads.Location = New System.Drawing.Point(200, 40)
		Me.chkLineLoads.Name = "chkLineLoads"
		Me.chkLineLoads.Size = New System.Drawing.Size(150, 16)
		Me.chkLineLoads.TabIndex = 17
		Me.chkLineLoads.Text = "Import Line Loads"
		'
		'ChkPointLoads
		'
		Me.ChkPointLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkPointLoads.Location = New System.Drawing.Point(200, 16)
		Me.ChkPointLoads.Name = "ChkPointLoads"
		Me.ChkPointLoads.Size = New System.Drawing.Size(150, 16)
		Me.ChkPointLoads.TabIndex = 16
		Me.ChkPointLoads.Text = "Import Point Loads"
		'
		'ChkFootings
		'
		Me.ChkFootings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkFootings.Location = New System.Drawing.Point(16, 112)
		Me.ChkFootings.Name = "ChkFootings"
		Me.ChkFootings.Size = New System.Drawing.Size(150, 16)
		Me.ChkFootings.TabIndex = 15
		Me.ChkFootings.Text = "Import Footings"
		'
		'ChkFloorSlabs
		'
		Me.ChkFloorSlabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkFloorSlabs.Location = New System.Drawing.Point(16, 88)
		Me.ChkFloorSlabs.Name = "ChkFloorSlabs"
		Me.ChkFloorSlabs.Size = New System.Drawing.Size(150, 16)
		Me.ChkFloorSlabs.TabIndex = 14
		Me.ChkFloorSlabs.Text = "Import Floor Slabs"
		'
		'ChkWalls
		'
		Me.ChkWalls.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkWalls.Location = New System.Drawing.Point(16, 64)
		Me.ChkWalls.Name = "ChkWalls"
		Me.ChkWalls.Size = New System.Drawing.Size(150, 16)
		Me.ChkWalls.TabIndex = 13
		Me.ChkWalls.Text = "Import Walls"
		'
		'ChkFrames
		'
		Me.ChkFrames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkFrames.Location = New System.Drawing.Point(16, 40)
		Me.ChkFrames.Name = "ChkFrames"
		Me.ChkFrames.Size = New System.Drawing.Size(150, 16)
		Me.ChkFrames.TabIndex = 12
		Me.ChkFrames.Text = "Import Frames"
		'
		'chkGrids
		'
		Me.chkGrids.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkGrids.Location = New System.Drawing.Point(16, 16)
		Me.chkGrids.Name = "chkGrids"
		Me.chkGrids.Size = New System.Drawing.Size(150, 16)
		Me.chkGrids.TabIndex = 11
		Me.chkGrids.Text = "Import Grids"
		'
		'gbxSoftware
		'
		Me.gbxSoftware.Controls.Add(Me.rbtSoftware2)
		Me.gbxSoftware.Controls.Add(Me.rbtSoftware1)
		Me.gbxSoftware.Controls.Add(Me.rbtSoftware0)
		Me.gbxSoftware.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.gbxSoftware.Location = New System.Drawing.Point(8, 16)
		Me.gbxSoftware.Name = "gbxSoftware"
		Me.gbxSoftware.Size = New System.Drawing.Size(360, 64)
		Me.gbxSoftware.TabIndex = 0
		Me.gbxSoftware.TabStop = False
		Me.gbxSoftware.Text = "Select ZenleLix Software"
		'
		'rbtSoftware2
		'
		Me.rbtSoftware2.Location = New System.Drawing.Point(200, 16)
		Me.rbtSoftware2.Name = "rbtSoftware2"
		Me.rbtSoftware2.Size = New System.Drawing.Size(104, 16)
		Me.rbtSoftware2.TabIndex = 7
		Me.rbtSoftware2.Text = "SAFE"
		'
		'rbtSoftware1
		'
		Me.rbtSoftware1.Checked = True
		Me.rbtSoftware1.Location = New System.Drawing.Point(24, 40)
		Me.rbtSoftware1.Name = "rbtSoftware1"
		Me.rbtSoftware1.Size = New System.Drawing.Size(104, 16)
		Me.rbtSoftware1.TabIndex = 6
		Me.rbtSoftware1.TabStop = True
		Me.rbtSoftware1.Text = "ETABS"
		'
		'rbtSoftware0
		'
		Me.rbtSoftware0.Location = New System.Drawing.Point(24, 16)
		Me.rbtSoftware0.Name = "rbtSoftware0"
		Me.rbtSoftware0.Size = New System.Drawing.Size(112, 16)
		Me.rbtSoftware0.TabIndex = 5
		Me.rbtSoftware0.Text = "SAP2000"
		'
		'frmOptions
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(394, 356)
		Me.Controls.Add(Me.gbx)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(151, 64)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmOptions"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "ETABS File Options"
		Me.gbx.ResumeLayout(False)
		Me.gbxEtabs.ResumeLayout(False)
		Me.gbxObjects.ResumeLayout(False)
		Me.gbxSoftware.ResumeLayout(False)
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
	Friend WithEvents gbx As System.Windows.Forms.GroupBox
	Friend WithEvents gbxSoftware As System.Windows.Forms.GroupBox
	Friend WithEvents gbxObjects As System.Windows.Forms.GroupBox
	Friend WithEvents gbxEtabs As System.Windows.Forms.GroupBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents chkLoadCombos As System.Windows.Forms.CheckBox
	Friend WithEvents chkAreaLoads As System.Windows.Forms.CheckBox
	Friend WithEvents chkLineLoads As System.Windows.Forms.CheckBox
	Friend WithEvents ChkPointLoads As System.Windows.Forms.CheckBox
	Friend WithEvents ChkFootings As System.Windows.Forms.CheckBox
	Friend WithEvents ChkFloorSlabs As System.Windows.Forms.CheckBox
	Friend WithEvents ChkWalls As System.Windows.Forms.CheckBox
	Friend WithEvents ChkFrames As System.Windows.Forms.CheckBox
	Friend WithEvents chkGrids As System.Windows.Forms.CheckBox
	Friend WithEvents rbtSoftware2 As System.Windows.Forms.RadioButton
	Friend WithEvents rbtSoftware1 As System.Windows.Forms.RadioButton
	Friend WithEvents rbtSoftware0 As System.Windows.Forms.RadioButton
	Friend WithEvents sfdFile As System.Windows.Forms.SaveFileDialog
	Friend WithEvents rbt1 As System.Windows.Forms.RadioButton
	Friend WithEvents rbt0 As System.Windows.Forms.RadioButton
#End Region 
End Class
