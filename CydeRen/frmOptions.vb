' A modal options dialog that lets the user choose which object categories (grids, frames, walls,
' slabs, footings, point, line and area loads, load combos) take part in a transfer, using the
' shared DoingExport flag to choose the direction. On load it adds each category's count from
' shared counters to its checkbox label, disables empty categories and preselects the others. When
' DoingExport is True it also hides the gbxEtabs group and shrinks the form. OK copies the
' checkbox states into either the Export* or the Import* flags and sets FormCancelled False;
' Cancel sets it True. Callers must set DoingExport and the counts before showing the form, and
' read the flags after it closes.
Option Strict Off
Option Explicit On
Partial Friend Class frmOptions
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' An instance becomes the shared default when DefInstance is building it, or when this form's
	''' type declares the entry point; any reflection failure is swallowed so the form still
	''' initializes.
	''' </summary>
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmOptions
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmOptions
		Get
			' A disposed form cannot be shown again, so a fresh one is built; the flag set around
			' New makes the constructor store that new instance as the default.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmOptions()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmOptions)
			' Assigning Nothing makes the next Get create a new instance.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region

	Private Sub frmOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


		CenterForm(Me)
		If DoingExport = False Then
			Me.Text = "File Options(Send Model to ETABS)"
		Else
			gbxObjects.Text = "Select Objects to Export"
			chkGrids.text = "Export Grids"
			ChkFrames.text = "Export Frames"
			ChkWalls.text = "Export Walls"
			ChkFloorSlabs.text = "Export Floor Slabs"
			ChkFootings.text = "Export Footings"
			ChkPointLoads.text = "Export Point Loads"
			chkLineLoads.text = "Export Line Loads"
			chkAreaLoads.text = "Export Area Loads"
			chkLoadCombos.text = "Export Load Combos"
			gbxEtabs.Visible = False
			Me.Text = "File Options(Update Model from ETABS)"
			' Buttons and the outer group move up by the hidden group's height so that no gap is
			' left.
			cmdOK.Top = cmdOK.Top - gbxEtabs.Height
			cmdCancel.Top = cmdCancel.Top - gbxEtabs.Height
			gbx.Height = gbx.Height - gbxEtabs.Height
			' The form's height includes its border and title bar, so the client-height cut is
			' scaled by the outer-to-client ratio. For example, with a group height of 100, a form
			' height of 500 and a client height of 460, the form shrinks by about 108.7, which
			' rounds to 109.
			Me.Height = Me.Height - ((gbxEtabs.Height * Me.Height) / Me.ClientRectangle.Height)
		End If

		' Str puts a leading space before non-negative numbers, and Trim removes it, so 12 grids
		' gives the label "Export Grids(12)".
		chkGrids.Text = chkGrids.Text & "(" & Trim(Str(NumberGrids)) & ")"
		ChkFrames.Text = ChkFrames.Text & "(" & Trim(Str(NumberFrames)) & ")"
		ChkWalls.Text = ChkWalls.Text & "(" & Trim(Str(NumberWalls)) & ")"
		ChkFloorSlabs.Text = ChkFloorSlabs.Text & "(" & Trim(Str(NumberFloors)) & ")"
		ChkPointLoads.Text = ChkPointLoads.Text & "(" & Trim(Str(NumberPointLoads)) & ")"
		chkLineLoads.Text = chkLineLoads.Text & "(" & Trim(Str(NumberLineLoads)) & ")"
		chkAreaLoads.Text = chkAreaLoads.Text & "(" & Trim(Str(NumberAreaLoads)) & ")"
		chkLoadCombos.Text = chkLoadCombos.Text & "(" & Trim(Str(NumberLoadCombos)) & ")"
		ChkFootings.Text = ChkFootings.Text & "(" & Trim(Str(NumberFootings)) & ")"

		' Categories whose count is zero or below are disabled, so they cannot be picked.
		chkGrids.Enabled = NumberGrids > 0
		ChkFrames.Enabled = NumberFrames > 0
		ChkWalls.Enabled = NumberWalls > 0
		ChkFloorSlabs.Enabled = NumberFloors > 0
		ChkPointLoads.Enabled = NumberPointLoads > 0
		chkLineLoads.Enabled = NumberLineLoads > 0
		chkAreaLoads.Enabled = NumberAreaLoads > 0
		chkLoadCombos.Enabled = NumberLoadCombos > 0
		ChkFootings.Enabled = NumberFootings > 0

		' Only non-empty categories are forced checked; empty ones keep their designer checked
		' state.
		If NumberGrids > 0 Then
			chkGrids.Checked = True
		End If
		If NumberFrames > 0 Then
			ChkFrames.Checked = True
		End If
		If NumberWalls > 0 Then
			ChkWalls.Checked = True
		End If
		If NumberFloors > 0 Then
			ChkFloorSlabs.Checked = True
		End If
		If NumberPointLoads > 0 Then
			ChkPointLoads.Checked = True
		End If
		If NumberLineLoads > 0 Then
			chkLineLoads.Checked = True
		End If
		If NumberAreaLoads > 0 Then
			chkAreaLoads.Checked = True
		End If
		If NumberLoadCombos > 0 Then
			chkLoadCombos.Checked = True
		End If
		If NumberFootings > 0 Then
			ChkFootings.Checked = True
		End If

		If DoingExport = False Then
			rbt1.Checked = True
		End If

		' These stay disabled whatever the direction.
		rbtSoftware0.Enabled = False ' disable SAP2000 export
		rbtSoftware2.Enabled = False ' disable SAFE export

		If ETABSPathAvailable Then
			rbt0.Enabled = True 'allow starting ETABS
		Else
			rbt0.Enabled = False 'default to not running ETABS
		End If

	End Sub

	Private Sub cmdOK_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) _
Handles cmdOK.Click

		' The file name is cleared before the optional dialog below fills it, so a stale name from
		' an earlier run never survives.
		EtabsImportFileName = ""
		FormCancelled = False


		'set variables so that appropriate objects will be imported back to revit
		If DoingExport = True Then
			If chkGrids.Checked = True Then
				ExportGrids = True
			Else
				ExportGrids = False
			End If
			If ChkFrames.Checked = True Then
				ExportFrames = True
			Else
				ExportFrames = False
			End If
			If ChkWalls.Checked = True Then
				ExportWalls = True
			Else
				ExportWalls = False
			End If
			If ChkFloorSlabs.Checked = True Then
				ExportFloors = True
			Else
				ExportFloors = False
			End If
			If ChkPointLoads.Checked = True Then
				ExportPointLoads = True
			Else
				ExportPointLoads = False
			End If
			If chkLineLoads.Checked = True Then
				ExportLineLoads = True
			Else
				ExportLineLoads = False
			End If
			If chkAreaLoads.Checked = True Then
				ExportAreaLoads = True
			Else
				ExportAreaLoads = False
			End If
			If chkLoadCombos.Checked = True Then
				ExportLoadCombos = True
			Else
				ExportLoadCombos = False
			End If
			If ChkFootings.Checked = True Then
				ExportFootings = True
			Else
				ExportFootings = False
			End If
		Else
			If chkGrids.Checked = True Then
				ImportGrids = True
			Else
				ImportGrids = False
			End If
			If ChkFrames.Checked = True Then
				ImportFrames = True
			Else
				ImportFrames = False
			End If
			If ChkWalls.Checked = True Then
				ImportWalls = True
			Else
				ImportWalls = False
			End If
			If ChkFloorSlabs.Checked = True Then
				ImportFloors = True
			Else
				ImportFloors = False
			End If
			If ChkPointLoads.Checked = True Then
				ImportPointLoads = True
			Else
				ImportPointLoads = False
			End If
			If chkLineLoads.Checked = True Then
				ImportLineLoads = True
			Else
				ImportLineLoads = False
			End If
			If chkAreaLoads.Checked = True Then
				ImportAreaLoads = True
			Else
				ImportAreaLoads = False
			End If
			If chkLoadCombos.Checked = True Then
				ImportLoadCombos = True
			Else
				ImportLoadCombos = False
			End If
			If ChkFootings.Checked = True Then
				ImportFootings = True
			Else
				ImportFootings = False
			End If
			'set the ETABS import mode
			If rbt1.Checked Then
				ETABSImportMode = 1
			End If
			If rbt0.Checked Then
				ETABSImportMode = 0
			End If

			' The file dialog runs only in mode 1, and it runs before the form closes.
			If ETABSImportMode = 1 Then
				ImportETABSDialog()
			End If
		End If

		Me.Close()

	End Sub

	Private Sub cmdCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) _
Handles cmdCancel.Click

		' No Export* or Import* flag is touched, so values from an earlier run remain as they
		' were.
		FormCancelled = True

		Me.Close()


	End Sub

	Private Sub rbtSoftware0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtSoftware0.CheckedChanged
		' This runs on every change to rbtSoftware0, whether it becomes checked or unchecked.
		rbt0.Enabled = False 'disable option to start SAP2000 from here
	End Sub


	Private Sub rbt0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbt0.CheckedChanged
		' This reapplies the path rule from load, so rbt0 stays disabled whenever no path is
		' available.
		If ETABSPathAvailable Then
			rbt0.Enabled = True 'allow starting ETABS
		Else
			rbt0.Enabled = False 'default to not running ETABS
		End If
	End Sub
End Class
