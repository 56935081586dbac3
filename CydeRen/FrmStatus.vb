' Runs a status dialog that moves model data in one of two directions, either from Revit or back
' into it, chosen by the shared DoingExport flag. Load sets the title and the selection checkbox,
' and leaves OK disabled. Start performs the transfer and then enables OK. OK and Cancel record
' the outcome in FormCancelled before closing. DefInstance keeps a shared default instance that
' the constructor can register itself as.
#Region "Option Statements"
Option Strict Off
Option Explicit On
#End Region


#Region "FrmStatus"
Friend Class FrmStatus
	Inherits System.Windows.Forms.Form
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        FormCancelled = True
        Me.Close()
        '  If the 'Cancel' button is clicked, close the form.
    End Sub

    Private Sub FrmStatus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        Me.Refresh()

        lstActivity.Items.Clear()
        lstActivity.Items.Add("Press 'Start' to continue.")
        ' The selection-only option can be ticked only when the shared state reports a Revit
        ' selection exists.
        If RevitSelectionAvailable = True Then
            chkSelection.Enabled = True
        Else
            chkSelection.Enabled = False
        End If
        If DoingExport = False Then
            Me.Text = "Send Model to ZenleLix Software"
        Else
            Me.Text = "Update Model from ZenleLix Software"
        End If
        ' OK stays disabled until Start has completed a transfer.
        cmdOK.Enabled = False
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        ' Disabling Start first keeps a second click from running the transfer again.
        cmdStart.Enabled = False
        ' Only Unchecked and Checked are mapped; an Indeterminate box leaves
        ' DoRevitSelectedItemsOnly at its previous value.
        If chkSelection.CheckState = CheckState.Unchecked Then
            DoRevitSelectedItemsOnly = False
        ElseIf chkSelection.CheckState = CheckState.Checked Then
            DoRevitSelectedItemsOnly = True
        End If

        ' The same DoingExport flag that chose the title picks the direction here: False reads
        ' from Revit, True writes to it.
        If DoingExport = False Then
            Call FillDataFromRevitApplication()
        Else
            Call UpDateDataToRevitApplication()
        End If
        cmdOK.Enabled = True
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        FormCancelled = False
        ' The checkbox is read again here because it may have changed after Start.
        If chkSelection.CheckState = CheckState.Unchecked Then
            DoRevitSelectedItemsOnly = False
        ElseIf chkSelection.CheckState = CheckState.Checked Then
            DoRevitSelectedItemsOnly = True
        End If

        Me.Close()
    End Sub


    Private Sub cmdCancel_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' FormCancelled True tells the caller the dialog was dismissed without accepting.
        FormCancelled = True
        Me.Close()
    End Sub

    Private Sub _mnuInfo_0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _mnuInfo_0.Click
        Call LoadAboutForm()
    End Sub

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As FrmStatus
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FrmStatus
        Get
            ' A closed form is disposed, so the getter builds a fresh one rather than returning
            ' the dead instance.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FrmStatus()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal value As FrmStatus)
            m_vb6FormDefInstance = value
        End Set
    End Property
#End Region 

    Public Sub New()
        MyBase.New()
        ' The first form built while DefInstance is creating one becomes the default. Otherwise a
        ' form becomes the default only if its type declares the entry point. Any failure while
        ' checking, such as a missing entry point, is swallowed and no default is set.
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
End Class
#End Region
